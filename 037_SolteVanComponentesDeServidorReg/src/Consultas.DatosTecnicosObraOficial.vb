' Builds SQL commands against the database registered as DBCentral, without running them, for two
' groups of tables: fee grading for building work (honorarios_edificacion and
' Documentos_fases_edificacion) and the official-works technical data of a document
' (Documentos_DatosTecnicos_ObraOficial and Datos_Complementarios_OO). Every function follows the
' same path. It appends SQL text to a StringBuilder, turning each argument into literal text with
' that database's QueryLiteral helpers. It then asks the database for a command holding the
' finished text and hands it back, leaving the caller to run and dispose of it. The functions
' share no state, and each one reads the clock itself when it stamps ultima_modificacion_fecha. If
' building fails, the exception goes to the server log and the caller receives a LogSavedException
' instead of the original error.
#Region "Imports"

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports System.Text
Imports SolteVan.ComponentesDeServidor

#End Region

Partial Public Module Consultas

#Region "BAREMACION HONORARIOS DE EDIFICACION"

    ''' <summary>
    ''' Returns an UPDATE that overwrites honorarios and c for one fee row and stamps who changed it
    ''' and when. The row is identified by the four-part key of expediente, document, phase and
    ''' group. If no row has that key, running the command changes zero rows and reports no error,
    ''' so a caller that needs the row to exist must check the affected count or use the insert
    ''' below.
    ''' </summary>
    Public Function dbCmdUpdateBaremacionHonorariosEdificacion( _
                                         ByVal idExpediente As Integer, _
                                         ByVal IdDocumento As Integer, _
                                         ByVal idFase As Double, _
                                         ByVal IdGrupo As Integer, _
                                         ByVal dC As Double, _
                                         ByVal dHonorarios As Double, _
                                         ByVal sUsuario As String _
                                        ) As IDbCommand

        Dim sSql As System.Text.StringBuilder
        Dim cm As IDbCommand

        Try

            ' The capacity is only a starting size; the builder grows if the text ends up longer.
            sSql = New System.Text.StringBuilder(248)
            ' Values are embedded as literal text rather than bound as command parameters, so the
            ' QueryLiteral conversion is the only formatting the values receive before the
            ' database parses them.
            sSql.Append("UPDATE honorarios_edificacion SET honorarios = " & _
                          Database("DBCentral").QueryLiteral.FromNumber(dHonorarios) & ",")
            sSql.Append(" c=" & _
                          Database("DBCentral").QueryLiteral.FromNumber(dC) & ",")
            ' Now is read while the text is built, not when the command runs, so a command held
            ' for a while before execution records the earlier build time.
            sSql.Append(" ultima_modificacion_fecha=" & _
                            Database("DBCentral").QueryLiteral.FromDateTime(Now) & ",")
            sSql.Append(" ultima_modificacion_usuario=" & _
                            Database("DBCentral").QueryLiteral.FromString(sUsuario))
            ' Every key uses equality and the conditions are joined with AND. For example,
            ' idExpediente 10, IdDocumento 3, idFase 2 and IdGrupo 1 touch only rows whose four
            ' columns hold exactly those values. idFase is a Double, so the phase literal is
            ' produced from a floating-point number.
            sSql.Append(" WHERE id_expediente = " & _
                          Database("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sSql.Append(" AND id_documento = " & _
                          Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            sSql.Append(" AND id_fase = " & _
                          Database("DBCentral").QueryLiteral.FromNumber(idFase))
            sSql.Append(" AND Grupo = " & _
                          Database("DBCentral").QueryLiteral.FromNumber(IdGrupo))

            ' The command is returned without being executed; the caller decides when to run it
            ' and must dispose of it.
            cm = Database("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            ' Disposes the command if one had been obtained before the failure, so nothing
            ' half-built is left behind.
            If Not cm Is Nothing Then
                cm.Dispose()
                cm = Nothing
            End If
            ' The original exception is kept only in the log file. Callers receive a bare
            ' LogSavedException that tells them the error is already recorded.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Runs on success and on failure alike and only drops the builder reference; the
            ' command in cm is unaffected.
            sSql = Nothing
        End Try

        Return cm

    End Function

    ''' <summary>
    ''' Returns an INSERT that creates one fee row for expediente, document, phase and group with
    ''' its c and honorarios values, and fills the audit columns at the same time. It does not check
    ''' for an existing row with the same key. What happens on a duplicate is up to the table's
    ''' constraints when the command runs.
    ''' </summary>
    Public Function dbCmdInsertBaremacionHonorariosEdificacion( _
                                         ByVal idExpediente As Integer, _
                                         ByVal IdDocumento As Integer, _
                                         ByVal idFase As Double, _
                                         ByVal IdGrupo As Integer, _
                                         ByVal dC As Double, _
                                         ByVal dHonorarios As Double, _
                                         ByVal sUsuario As String _
                                        ) As IDbCommand

        Dim sSql As System.Text.StringBuilder
        Dim cm As IDbCommand

        Try

            sSql = New System.Text.StringBuilder(323)
            ' The column list fixes the order the values must follow: id_expediente, id_documento,
            ' id_fase, grupo, C, honorarios, then the two audit columns.
            sSql.Append("INSERT INTO honorarios_edificacion ( id_expediente , id_documento , ")
            sSql.Append("id_fase , grupo, C, honorarios , ultima_modificacion_fecha ,ultima_modificacion_usuario) ")
            ' Each value is appended in the same position as its column. With 10, 3, 2, 1, 0.8 and
            ' 1200, the list reads 10,3,2,1,0.8,1200 followed by the time and user literals,
            ' assuming FromNumber writes plain decimals. Adding a column means adding it at the
            ' same place in both lists.
            sSql.Append(" VALUES ( " & _
                           Database("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sSql.Append("," & _
                            Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            sSql.Append("," & _
                        Database("DBCentral").QueryLiteral.FromNumber(idFase))
            sSql.Append("," & _
                        Database("DBCentral").QueryLiteral.FromNumber(IdGrupo))
            sSql.Append("," & _
                        Database("DBCentral").QueryLiteral.FromNumber(dC))
            sSql.Append("," & _
                        Database("DBCentral").QueryLiteral.FromNumber(dHonorarios))
            sSql.Append("," & _
                            Database("DBCentral").QueryLiteral.FromDateTime(Now))
            ' The closing parenthesis of VALUES is appended together with the last literal, so any
            ' value added after the user must move that parenthesis.
            sSql.Append("," & _
                            Database("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

            cm = Database("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If Not cm Is Nothing Then
                cm.Dispose()
                cm = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return cm

    End Function

    ''' <summary>
    ''' Returns an INSERT for one Documentos_fases_edificacion row carrying the percentage
    ''' (porcentaje) for a document, phase and group. The row is stamped with the current time and
    ''' the given user, like the fee rows above.
    ''' </summary>
    Public Function dbCmdInsertDocumentoFasesEdificacion( _
                                         ByVal idExpediente As Integer, _
                                         ByVal IdDocumento As Integer, _
                                         ByVal idFase As Double, _
                                         ByVal idInstalacion As Byte, _
                                         ByVal IdGrupo As Integer, _
                                         ByVal Porcentaje As Double, _
                                         ByVal sUsuario As String _
                                        ) As IDbCommand

        Dim sSql As System.Text.StringBuilder
        Dim cm As IDbCommand

        Try

            sSql = New System.Text.StringBuilder(323)
            ' Seven columns are named here, and exactly seven literals follow in the same order:
            ' expediente, document, phase, group, percentage, time and user.
            sSql.Append("INSERT INTO Documentos_fases_edificacion ( id_expediente , id_documento , ")
            sSql.Append("id_fase , grupo, porcentaje , ultima_modificacion_fecha ,ultima_modificacion_usuario) ")
            sSql.Append(" VALUES ( " & _
                           Database("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sSql.Append("," & _
                            Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            sSql.Append("," & _
                        Database("DBCentral").QueryLiteral.FromNumber(idFase))
            sSql.Append("," & _
                        Database("DBCentral").QueryLiteral.FromNumber(IdGrupo))
            sSql.Append("," & _
                        Database("DBCentral").QueryLiteral.FromNumber(Porcentaje))
            sSql.Append("," & _
                            Database("DBCentral").QueryLiteral.FromDateTime(Now))
            sSql.Append("," & _
                            Database("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

            cm = Database("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If Not cm Is Nothing Then
                cm.Dispose()
                cm = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return cm

    End Function

    ''' <summary>
    ''' Returns an UPDATE that only refreshes the audit pair, ultima_modificacion_fecha and
    ''' ultima_modificacion_usuario, on the Documentos_fases_edificacion rows matching the four
    ''' keys. All other columns, including porcentaje, keep their values.
    ''' </summary>
    Public Function dbCmdUpdateDocumentosFasesEdificacionAuditoria( _
                                             ByVal idExpediente As Integer, _
                                             ByVal IdDocumento As Integer, _
                                             ByVal idFase As Double, _
                                             ByVal IdGrupo As Integer, _
                                             ByVal sUsuario As String _
                                            ) As IDbCommand

        Dim sSql As System.Text.StringBuilder
        Dim cm As IDbCommand

        Try
            sSql = New System.Text.StringBuilder(248)
            ' SET opens here and the date assignment follows directly, so the two audit columns
            ' are the only ones assigned.
            sSql.Append("UPDATE documentos_fases_edificacion SET ")
            sSql.Append(" ultima_modificacion_fecha=" & _
                            Database("DBCentral").QueryLiteral.FromDateTime(Now) & ",")
            sSql.Append(" ultima_modificacion_usuario=" & _
                            Database("DBCentral").QueryLiteral.FromString(sUsuario))
            ' The key set matches the fee update above (expediente, document, phase and group), so
            ' both commands can be aimed at the same combination.
            sSql.Append(" WHERE id_expediente = " & _
                          Database("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sSql.Append(" AND id_documento = " & _
                          Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            sSql.Append(" AND id_fase = " & _
                          Database("DBCentral").QueryLiteral.FromNumber(idFase))
            sSql.Append(" AND Grupo = " & _
                          Database("DBCentral").QueryLiteral.FromNumber(IdGrupo))

            cm = Database("DBCentral").NewCommand(sSql.ToString)
        Catch ex As Exception
            If Not cm Is Nothing Then
                cm.Dispose()
                cm = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return cm

    End Function

#End Region

#Region "DATOS TECNICOS"

    ''' <summary>
    ''' Returns a SELECT that reads only the Fecha column of the technical-data row for an
    ''' expediente and document. A caller that needs just the date does not have to fetch the whole
    ''' row.
    ''' </summary>
    Public Function dbCmdSelectDocumentoDatosTecnicosObraOficialFecha( _
                                               ByVal IdExpediente As Integer, _
                                               ByVal IdDocumento As String _
                                              ) As System.Data.IDbCommand

        Dim sSql As System.Text.StringBuilder
        Dim cm As System.Data.IDbCommand

        Try
            sSql = New System.Text.StringBuilder(183)
            sSql.Append("SELECT  Fecha ")
            sSql.Append("FROM Documentos_DatosTecnicos_ObraOFicial ")
            sSql.Append(" WHERE id_expediente = " & _
                           Database("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            ' IdDocumento arrives as a String and is turned into a Double by CDbl, which follows
            ' the current culture's number format. For example, "15" becomes 15. A non-numeric
            ' text such as "abc" throws inside the Try, and the caller receives a
            ' LogSavedException.
            sSql.Append(" AND id_documento = " & _
                           Database("DBCentral").QueryLiteral.FromNumber(CDbl(IdDocumento)))

            cm = Database("DBCentral").NewCommand(sSql.ToString)
        Catch ex As Exception
            If Not cm Is Nothing Then
                cm.Dispose()
                cm = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return cm

    End Function

    ''' <summary>
    ''' Returns a SELECT of the full technical-data row for an expediente and document. The column
    ''' order given here is the order a reader sees. Code that reads by position must change
    ''' together with this list.
    ''' </summary>
    Public Function dbCmdSelectDocumentoDatosTecnicosObraOficial( _
                                                ByVal IdExpediente As Integer, _
                                                ByVal IdDocumento As String _
                                               ) As System.Data.IDbCommand

        Dim sSql As System.Text.StringBuilder
        Dim cm As System.Data.IDbCommand

        Try
            sSql = New System.Text.StringBuilder(183)
            ' The list holds sixteen columns, from the keys and Id_Tipo through the flags and
            ' percentages to Anulado_Razon. The audit columns are not read back.
            sSql.Append("SELECT id_Expediente, id_Documento, Id_Tipo, Pc, Hb, Fecha, Vivienda_Social, Expediente_Admin, Porcen_Vivienda_Social,Porcen_Expediente_Admin, Cobrado, Anulado, Pendiente_Confirmar, Error_Objetivo, Recalculo, Anulado_Razon ")
            sSql.Append(" FROM Documentos_DatosTecnicos_ObraOFicial ")
            sSql.Append(" WHERE id_expediente = " & _
                              Database("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            ' Uses the same String-to-Double conversion as the date query, so the same input rules
            ' and failure path apply.
            sSql.Append(" AND id_documento = " & _
                              Database("DBCentral").QueryLiteral.FromNumber(CDbl(IdDocumento)))

            cm = Database("DBCentral").NewCommand(sSql.ToString)
        Catch ex As Exception
            If Not cm Is Nothing Then
                cm.Dispose()
                cm = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return cm

    End Function

    ''' <summary>
    ''' Returns a DELETE for the technical-data rows of one expediente and document. Every row
    ''' matching both values is removed, and if none match, zero rows are affected.
    ''' </summary>
    Public Function dbCmdDeleteDocumentoDatosTecnicosObraOficial( _
                                               ByVal IdExpediente As Integer, _
                                               ByVal IdDocumento As Integer _
                                              ) As System.Data.IDbCommand

        Dim sSql As System.Text.StringBuilder
        Dim cm As System.Data.IDbCommand

        Try

            ' Unlike the two queries above, the document id here is already an Integer, so no text
            ' conversion can fail.
            sSql = New System.Text.StringBuilder(122)
            sSql.Append("DELETE From Documentos_DatosTecnicos_Obraoficial ")
            sSql.Append("WHERE id_expediente = " & _
                          Database("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sSql.Append("AND id_documento = " & _
                          Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))

            cm = Database("DBCentral").NewCommand(sSql.ToString)
        Catch ex As Exception
            If Not cm Is Nothing Then
                cm.Dispose()
                cm = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return cm

    End Function

    ''' <summary>
    ''' Returns an INSERT that writes every data column of a technical-data row, including the state
    ''' columns cobrado, anulado, Pendiente_Confirmar, Error_objetivo, Recalculo and Anulado_Razon.
    ''' It is one of two overloads: this one takes seventeen arguments and the shorter one eleven,
    ''' so the compiler picks by argument count.
    ''' </summary>
    Public Function dbCmdInsertDocumentoDatosTecnicosObraOficial( _
                                                   ByVal idExpediente As Integer, _
                                                   ByVal idDocumento As Integer, _
                                                   ByVal iIdTipo As Integer, _
                                                   ByVal dPc As Number, _
                                                   ByVal dHb As Number, _
                                                   ByVal dtFecha As Date, _
                                                   ByVal bViviendaSocial As Number, _
                                                   ByVal bExpedienteAdmin As Number, _
                                                   ByVal dtPorcenViviendaSocial As Number, _
                                                   ByVal dtPorcenExpedienteAdmin As Number, _
                                                   ByVal iCobrado As Number, _
                                                   ByVal iAnulado As Number, _
                                                   ByVal iPendienteConfirmar As Number, _
                                                   ByVal iError As Number, _
                                                   ByVal iRecalculo As Number, _
                                                   ByVal sAnuladoRazon As String, _
                                                   ByVal sUsuario As String _
                                                  ) As System.Data.IDbCommand

        Dim sSql As System.Text.StringBuilder
        Dim cm As System.Data.IDbCommand

        Try

            sSql = New System.Text.StringBuilder(423)
            ' Eighteen columns are listed across these appends, and eighteen literals follow in
            ' matching order, ending with the build-time clock value and the user.
            sSql.Append("INSERT INTO Documentos_DatosTecnicos_ObraOficial ( id_expediente, id_documento, Id_tipo, pc, hb, fecha")
            sSql.Append(", Vivienda_Social, Expediente_Admin, Porcen_Vivienda_Social, Porcen_Expediente_Admin ")
            sSql.Append(", cobrado, anulado, Pendiente_Confirmar, Error_objetivo, Recalculo, Anulado_Razon ")
            sSql.Append(", ultima_modificacion_fecha , ultima_modificacion_usuario ")
            sSql.Append(") VALUES ( " & _
                              Database("DBCentral").QueryLiteral.FromNumber(idExpediente) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(idDocumento) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(iIdTipo) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(dPc) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(dHb) & " ")
            ' dtFecha is the caller's own date for the Fecha column and is separate from the
            ' modification time stamped further down with Now.
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromDateTime(dtFecha) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(bViviendaSocial) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(bExpedienteAdmin) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(dtPorcenViviendaSocial) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(dtPorcenExpedienteAdmin) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(iCobrado) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(iAnulado) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(iPendienteConfirmar) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(iError) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(iRecalculo) & " ")
            ' The cancellation reason is the only free text among the data values and goes through
            ' FromString, like the user name.
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromString(sAnuladoRazon) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sSql.Append(") ")

            cm = Database("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If Not cm Is Nothing Then
                cm.Dispose()
                cm = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return cm

    End Function

    ''' <summary>
    ''' Shorter overload that inserts only the keys, type, pc, hb, Fecha, the two indicator values
    ''' and their two percentages, plus the audit pair. The columns cobrado through Anulado_Razon
    ''' are left out of the list, so each of them receives whatever the table supplies for an
    ''' omitted column.
    ''' </summary>
    Public Function dbCmdInsertDocumentoDatosTecnicosObraOficial( _
                                              ByVal idExpediente As Integer, _
                                              ByVal idDocumento As Integer, _
                                              ByVal iIdTipo As Integer, _
                                              ByVal dPc As Number, _
                                              ByVal dHb As Number, _
                                              ByVal dtFecha As Date, _
                                              ByVal bViviendaSocial As Number, _
                                              ByVal bExpedienteAdmin As Number, _
                                              ByVal dtPorcenViviendaSocial As Number, _
                                              ByVal dtPorcenExpedienteAdmin As Number, _
                                              ByVal sUsuario As String _
                                             ) As System.Data.IDbCommand

        Dim sSql As System.Text.StringBuilder
        Dim cm As System.Data.IDbCommand

        Try

            sSql = New System.Text.StringBuilder(423)
            ' The column list here has twelve entries against the eighteen of the longer overload,
            ' and the value list below mirrors it exactly.
            sSql.Append("INSERT INTO Documentos_DatosTecnicos_ObraOficial ( id_expediente, id_documento, Id_tipo, pc, hb, fecha")
            sSql.Append(", Vivienda_Social, Expediente_Admin, Porcen_Vivienda_Social, Porcen_Expediente_Admin ")
            sSql.Append(", ultima_modificacion_fecha , ultima_modificacion_usuario ")
            sSql.Append(") VALUES ( " & _
                              Database("DBCentral").QueryLiteral.FromNumber(idExpediente) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(idDocumento) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(iIdTipo) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(dPc) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(dHb) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromDateTime(dtFecha) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(bViviendaSocial) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(bExpedienteAdmin) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(dtPorcenViviendaSocial) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromNumber(dtPorcenExpedienteAdmin) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sSql.Append(", " & _
                              Database("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sSql.Append(") ")

            cm = Database("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If Not cm Is Nothing Then
                cm.Dispose()
                cm = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return cm

    End Function

    ''' <summary>
    ''' Returns an UPDATE that rewrites all data columns of the technical-data rows for one
    ''' expediente and document, including the state columns and Anulado_Razon, and stamps the audit
    ''' pair. id_Tipo is changed as a normal value, while id_expediente and id_documento only select
    ''' the rows.
    ''' </summary>
    Public Function dbCmdUpdateDocumentoDatosTecnicosObraOficial( _
                                                   ByVal idExpediente As Integer, _
                                                   ByVal idDocumento As Integer, _
                                                   ByVal iIdTipo As Integer, _
                                                   ByVal dPc As Number, _
                                                   ByVal dHb As Number, _
                                                   ByVal dtFecha As Date, _
                                                   ByVal bViviendaSocial As Number, _
                                                   ByVal bExpedienteAdmin As Number, _
                                                   ByVal dtPorcenViviendaSocial As Number, _
                                                   ByVal dtPorcenExpedienteAdmin As Number, _
                                                   ByVal iCobrado As Number, _
                                                   ByVal iAnulado As Number, _
                                                   ByVal iPendienteConfirmar As Number, _
                                                   ByVal iError As Number, _
                                                   ByVal iRecalculo As Number, _
                                                   ByVal sAnuladoRazon As String, _
                                                   ByVal sUsuario As String _
                                                  ) As System.Data.IDbCommand

        Dim sSql As System.Text.StringBuilder
        Dim cm As System.Data.IDbCommand

        Try

            sSql = New System.Text.StringBuilder(253)

            ' Each SET pair carries its own trailing comma except the last, the user assignment.
            ' Inserting or removing an assignment means keeping that comma pattern so the
            ' statement stays valid.
            sSql.Append("UPDATE Documentos_DatosTecnicos_ObraOficial")
            sSql.Append(" SET Pc = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(dPc) & ",")
            sSql.Append(" hb = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(dHb) & ",")
            sSql.Append(" fecha = " & _
                             Database("DBCentral").QueryLiteral.FromDateTime(dtFecha) & ",")
            sSql.Append(" Vivienda_Social = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(bViviendaSocial) & ",")
            sSql.Append(" Expediente_Admin = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(bExpedienteAdmin) & ",")
            sSql.Append(" Porcen_Vivienda_Social= " & _
                             Database("DBCentral").QueryLiteral.FromNumber(dtPorcenViviendaSocial) & ",")
            sSql.Append(" Porcen_Expediente_Admin  = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(dtPorcenExpedienteAdmin) & ",")
            sSql.Append(" id_Tipo = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(iIdTipo) & ",")
            sSql.Append(" cobrado = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(iCobrado) & ",")
            sSql.Append(" anulado = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(iAnulado) & ",")
            sSql.Append(" Pendiente_Confirmar = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(iPendienteConfirmar) & ",")
            sSql.Append(" error_objetivo = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(iError) & ",")
            ' Recalculo and the other state values are passed as the caller gives them, with no
            ' range checks here. Any limits come from the table when the command runs.
            sSql.Append(" Recalculo = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(iRecalculo) & ",")
            sSql.Append(" Anulado_razon = " & _
                             Database("DBCentral").QueryLiteral.FromString(sAnuladoRazon) & ",")
            sSql.Append(" ultima_modificacion_fecha=" & _
                            Database("DBCentral").QueryLiteral.FromDateTime(Now) & ",")
            sSql.Append(" ultima_modificacion_usuario=" & _
                            Database("DBCentral").QueryLiteral.FromString(sUsuario))
            ' The rows are matched only by expediente and document, so every row sharing that pair
            ' receives the same new values.
            sSql.Append("WHERE id_expediente = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sSql.Append("AND id_documento = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(idDocumento))

            cm = Database("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If Not cm Is Nothing Then
                cm.Dispose()
                cm = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return cm

    End Function

    ''' <summary>
    ''' Shorter update overload that sets only Pc, hb, Fecha, the two indicators, their percentages
    ''' and id_Tipo, plus the audit pair. Unlike the short insert, the columns it leaves out keep
    ''' their stored values, because an UPDATE does not touch columns that are not assigned.
    ''' </summary>
    Public Function dbCmdUpdateDocumentoDatosTecnicosObraOficial( _
                                               ByVal idExpediente As Integer, _
                                               ByVal idDocumento As Integer, _
                                               ByVal iIdTipo As Integer, _
                                               ByVal dPc As Number, _
                                               ByVal dHb As Number, _
                                               ByVal dtFecha As Date, _
                                               ByVal bViviendaSocial As Number, _
                                               ByVal bExpedienteAdmin As Number, _
                                               ByVal dtPorcenViviendaSocial As Number, _
                                               ByVal dtPorcenExpedienteAdmin As Number, _
                                               ByVal sUsuario As String _
                                              ) As System.Data.IDbCommand

        Dim sSql As System.Text.StringBuilder
        Dim cm As System.Data.IDbCommand

        Try

            sSql = New System.Text.StringBuilder(253)

            ' The table name is appended without a trailing space, so the next fragment must begin
            ' with one, as " SET" does.
            sSql.Append("UPDATE Documentos_DatosTecnicos_ObraOficial")
            sSql.Append(" SET Pc = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(dPc) & ",")
            sSql.Append(" hb = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(dHb) & ",")
            sSql.Append(" fecha = " & _
                             Database("DBCentral").QueryLiteral.FromDateTime(dtFecha) & ",")
            sSql.Append(" Vivienda_Social = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(bViviendaSocial) & ",")
            sSql.Append(" Expediente_Admin = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(bExpedienteAdmin) & ",")
            sSql.Append(" Porcen_Vivienda_Social= " & _
                             Database("DBCentral").QueryLiteral.FromNumber(dtPorcenViviendaSocial) & ",")
            sSql.Append(" Porcen_Expediente_Admin  = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(dtPorcenExpedienteAdmin) & ",")
            ' id_Tipo is assigned last among the data columns here, as in the longer overload, so
            ' both overloads change the type while keeping the row's keys.
            sSql.Append(" id_Tipo = " & _
                             Database("DBCentral").QueryLiteral.FromNumber(iIdTipo) & ",")
            sSql.Append(" ultima_modificacion_fecha=" & _
                            Database("DBCentral").QueryLiteral.FromDateTime(Now) & ",")
            sSql.Append(" ultima_modificacion_usuario=" & _
                            Database("DBCentral").QueryLiteral.FromString(sUsuario))
            sSql.Append("WHERE id_expediente = " & _
                              Database("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sSql.Append("AND id_documento = " & _
                              Database("DBCentral").QueryLiteral.FromNumber(idDocumento))

            cm = Database("DBCentral").NewCommand(sSql.ToString)
        Catch ex As Exception
            If Not cm Is Nothing Then
                cm.Dispose()
                cm = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return cm

    End Function

    '---> Datos Complementarios referente a un codigo de estudio y para obra oficial
    Public Function dbCmdSelectDatosComplementariosObraOficial(ByVal sCodigoEstudio As String) As System.Data.IDbCommand

        Dim sSql As System.Text.StringBuilder
        Dim cm As System.Data.IDbCommand

        Try

            ' Builds a SELECT of the supplementary official-works data for one study code. Some
            ' columns come back already formatted as display text rather than as raw values.
            sSql = New System.Text.StringBuilder(122)

            ' Style 103 in convert gives the date as dd/mm/yyyy text. OrzamentoAdx is returned as
            ' whatever dbo.moneda produces for it with argument 1. Boletin_Publicacion is extended
            ' with an HTML anchor of class hipervinculo whose quotes are built with char(34). For
            ' a link value L, the anchor reads href="L" and shows L in a size-1 font. isnull turns
            ' a NULL link into an empty string so it does not blank the whole concatenation.
            sSql.Append("SELECT Id_Expediente,Codigo, convert(varchar,Data_Publicacion,103) as Data_Publicacion, dbo.moneda(OrzamentoAdx,1) as OrzamentoAdx, Fases,Boletin_Publicacion  + '    <a class='+char(34)+'hipervinculo'+char(34)+' href='+char(34)+isnull(link,'') +char(34)+'><font size=1>'+isnull(link,'')+'</font></a>' as Boletin_Publicacion")
            ' The study code is compared as a string literal through FromString. Every row with
            ' that code is returned, and an unknown code yields an empty result.
            sSql.Append(" FROM  Datos_Complementarios_OO WHERE codigo = " & Database("DBCentral").QueryLiteral.FromString(sCodigoEstudio))

            ' Only the command object is returned; the caller executes it and reads the formatted
            ' columns by the aliases given above.
            cm = Database("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            ' Follows the same failure path as the other builders: dispose whatever command
            ' exists, log the error, then throw LogSavedException.
            If Not cm Is Nothing Then
                cm.Dispose()
                cm = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try

        ' The caller owns the returned command and must dispose of it after use.
        Return cm

    End Function


#End Region
    
End Module
