' Builds, without executing them, the SQL commands for the DBCentral database that stamp audit
' data on documentos, carpetas and expedientes, manage marks in Documentos_Resincronizar, and
' refresh ultima_modificacion_fecha across the TP_ tables of the registro documental. Each
' function assembles the statement text in a StringBuilder, takes literals from
' Database.Item("DBCentral").QueryLiteral or from ToString, and passes the text to NewCommand. The
' resulting IDbCommand is returned for the caller to execute and dispose. Audit column text comes
' from the Audit helper and is added only when Audit.IsAuditColumnsPresent is true. Every function
' shares one failure path: the exception is written with SaveErrorInLogFile and replaced by a new
' LogSavedException, so callers never receive the original exception type.
Imports System.Text
Imports Generic.ServiceComponents
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Constantes
Imports System.Data

Partial Public Module Consultas
#Region "Documentos"

    ''' <summary>
    ''' Se prepara el comando que actualiza el documento.
    ''' </summary>
    Public Function _
        dbCmdUpdateDocumentoAuditoriaUsuarioInicial(ByVal iIdExpediente As Integer,
                                             ByVal iIdDocumento As Integer,
                                             ByVal sUsuarioInicial As String,
                                             ByVal iIdAplicacionOrigen As TiposAplicacionesOrigen,
                                             Optional ByVal iIdObjetoWorkflowInicial As Integer = 0) As IDbCommand
        ' Builds an UPDATE that records the initial user and the originating application on one
        ' document, and optionally the initial workflow object, for the row matched by expediente
        ' and document together.
        Dim objStrBuilder As StringBuilder
        Dim objDbCommand As IDbCommand

        Try
            ' The number given to the StringBuilder is only its starting capacity; the builder
            ' grows if the statement text is longer.
            objStrBuilder = New StringBuilder(295)

            objStrBuilder.Append("UPDATE documentos SET ultima_modificacion_usuario_inicial= " &
                                 Database.Item("DBCentral").QueryLiteral.FromString(sUsuarioInicial) & " ")
            ' The enum is converted to Byte and its number is written straight into the SQL, so
            ' the column receives the numeric value of the TiposAplicacionesOrigen member, not its
            ' name.
            objStrBuilder.Append(" ,id_aplicacion_origen = " & CType(iIdAplicacionOrigen, Byte).ToString & " ")
            ' A zero or negative id leaves id_objeto_unico_workflow_inicial out of the SET list,
            ' so the column keeps its null and the row can still be updated by a later call; a
            ' positive id fills the column.
            If iIdObjetoWorkflowInicial > 0 Then
                objStrBuilder.Append(" ,id_objeto_unico_workflow_inicial = " & iIdObjetoWorkflowInicial.ToString & " ")
            End If
            ' Both key ids pass through QueryLiteral.FromNumber, and the two conditions together
            ' select the document row.
            objStrBuilder.Append("WHERE id_expediente= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            objStrBuilder.Append(" AND  id_documento= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            ' Only rows whose initial workflow object is still null match. Once a call has stored
            ' a positive workflow id, later calls for the same document update nothing, and the
            ' first recorded user and origin are kept.
            objStrBuilder.Append(" AND  id_objeto_unico_workflow_inicial is null ")

            ' NewCommand only creates the command from the text; nothing runs here, and the
            ' returned IDbCommand belongs to the caller, who executes and disposes it.
            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            ' The error is logged first and then replaced by LogSavedException, so callers can
            ' tell that the failure has already been written to the log file.
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function


    ''' <summary>
    ''' Se prepara la consulta que actualiza el campo id_expediente.
    ''' </summary>
    Public Function _
       dbCmdUpdateDocumentoAuditoriaReSincro(ByVal iIdExpediente As Integer,
                                             ByVal iIdDocumento As Integer,
                                             ByVal oAuditUpdate As Object()) As IDbCommand
        ' Builds an UPDATE whose SET assigns id_expediente the same value the WHERE clause
        ' requires, so the key does not change and the real effect is the audit assignments
        ' appended after it. For 42 the text starts "UPDATE documentos SET id_expediente=  42",
        ' then the audit text, then the WHERE on expediente 42 and the given document.
        Dim objStrBuilder As StringBuilder
        Dim objDbCommand As IDbCommand

        Try
            objStrBuilder = New StringBuilder(295)
            Dim sSqlAudit = ""
            ' When the table has no audit columns, the audit text stays empty and the statement
            ' only assigns the key to itself, which changes no data.
            If Audit.IsAuditColumnsPresent Then
                sSqlAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            objStrBuilder.Append("UPDATE documentos SET id_expediente=  " & iIdExpediente.ToString)
            objStrBuilder.Append(sSqlAudit)
            objStrBuilder.Append("WHERE id_expediente= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            objStrBuilder.Append(" AND  id_documento= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")

            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function


    ''' <summary>
    ''' Se prepara la consulta que actualiza el campo presentado.
    ''' </summary>
    Public Function _
        dbCmdUpdateDocumentoPresentado(ByVal iIdExpediente As Integer,
                                       ByVal iIdDocumento As Integer,
                                       ByVal iPresentado As Byte) As IDbCommand
        ' Builds an UPDATE that marks one document, identified by expediente and document, as
        ' presented or not presented.
        Dim objStrBuilder As StringBuilder
        Dim objDbCommand As IDbCommand

        Try
            objStrBuilder = New StringBuilder(295)
            ' Only the exact value 1 counts as presented; it also stamps fecha_entrada with the
            ' database server's getdate(). Any other byte, such as 0 or 2, clears presentado and
            ' leaves fecha_entrada as it was.
            If iPresentado = 1 Then
                objStrBuilder.Append("UPDATE documentos SET presentado= 1, fecha_entrada= getdate() ")
            Else
                objStrBuilder.Append("UPDATE documentos SET presentado = 0 ")
            End If

            'Carga la consulta realizando el UPDATE
            objStrBuilder.Append(" WHERE id_expediente= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            objStrBuilder.Append(" AND  id_documento= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")

            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function


    ''' <summary>
    ''' Se prepara el comando que actualiza los campos de auditoría del documento.
    ''' </summary>
    Public Function _
        dbCmdUpdateDocumentoAuditoria(ByVal iIdExpediente As Integer,
                                      ByVal iIdDocumento As Integer,
                                      ByVal sUsuario As String) As IDbCommand
        ' Builds an UPDATE that stamps one document with the audit user and an audit date. The
        ' date is taken from the application's clock through Now, unlike the getdate() calls
        ' elsewhere in this module, which use the database server's clock.
        Dim objStrBuilder As StringBuilder
        Dim objDbCommand As IDbCommand
        Dim sSqlAudit As String

        Try
            objStrBuilder = New StringBuilder(295)

            ' FromDateTime turns the current local time into the literal, and the comma that
            ' follows separates it from the user assignment on the next line.
            objStrBuilder.Append("UPDATE documentos SET ultima_modificacion_fecha_auditoria=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & ",")
            objStrBuilder.Append(" ultima_modificacion_usuario_auditoria=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            objStrBuilder.Append(sSqlAudit)
            'Carga la consulta realizando el UPDATE
            objStrBuilder.Append("WHERE id_expediente= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            objStrBuilder.Append(" AND  id_documento= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")

            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function

    ''' <summary>
    ''' Se prepara la consulta que actualiza el campo id_carpeta.
    ''' </summary>
    Public Function _
       dbCmdUpdateCarpetaAuditoria(ByVal iIdCarpeta As Integer,
                                             ByVal iIdExpediente As Integer,
                                             ByVal oAuditUpdate As Object()) As IDbCommand
        ' Applies the document resynchronisation pattern to carpetas: id_carpeta is set to the
        ' value the WHERE clause already requires, so only the appended audit columns change, on
        ' the folder matched by both expediente and carpeta.
        Dim objStrBuilder As StringBuilder
        Dim objDbCommand As IDbCommand

        Try
            objStrBuilder = New StringBuilder(295)

            Dim sSqlAudit = ""
            If Audit.IsAuditColumnsPresent Then
                sSqlAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            objStrBuilder.Append("UPDATE carpetas SET id_carpeta=  " & iIdCarpeta.ToString)
            objStrBuilder.Append(sSqlAudit)
            objStrBuilder.Append("WHERE id_expediente= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            objStrBuilder.Append(" AND  id_carpeta= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCarpeta) & " ")


            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function

    ''' <summary>
    ''' Se prepara la consulta que actualiza el campo id_expediente.
    ''' </summary>
    Public Function _
        dbCmdUpdateCarpetaExpedienteAuditoria(ByVal iIdExpediente As Integer,
                                              ByVal iIdCarpeta As Integer,
                                              ByVal oAuditUpdate As Object()) As IDbCommand
        ' Builds the same key-to-itself update on carpetas, with id_expediente as the assigned
        ' column. The row is still selected by expediente and carpeta, so for expediente 5 and
        ' carpeta 2 only that folder's audit columns are touched.
        Dim objStrBuilder As StringBuilder
        Dim objDbCommand As IDbCommand

        Try
            objStrBuilder = New StringBuilder(295)

            Dim sSqlAudit = ""
            If Audit.IsAuditColumnsPresent Then
                sSqlAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            objStrBuilder.Append("UPDATE carpetas SET id_expediente=  " & iIdExpediente.ToString)
            objStrBuilder.Append(sSqlAudit)
            objStrBuilder.Append("WHERE id_expediente= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            objStrBuilder.Append(" AND id_carpeta= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCarpeta) & " ")

            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function

    ''' <summary>
    ''' Se prepara la consulta que actualiza el campo id_expediente.
    ''' </summary>
    Public Function _
       dbCmdUpdateExpedienteAuditoria(ByVal iIdExpediente As Integer,
                                      ByVal oAuditUpdate As Object()) As IDbCommand
        ' Expediente-level version of the same pattern: id_expediente is assigned its own value,
        ' and each expedientes row with that id receives the audit values. Without audit columns
        ' the statement changes no data.
        Dim objStrBuilder As StringBuilder
        Dim objDbCommand As IDbCommand

        Try
            objStrBuilder = New StringBuilder(295)
            Dim sSqlAudit = ""
            If Audit.IsAuditColumnsPresent Then
                sSqlAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            objStrBuilder.Append("UPDATE expedientes SET id_expediente=  " & iIdExpediente.ToString)
            objStrBuilder.Append(sSqlAudit)
            objStrBuilder.Append("WHERE id_expediente= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")

            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function

#End Region


#Region "Documentos resincronizados"

    ''' <summary>
    ''' Se prepara la consulta que inserta el marcado.
    ''' </summary>
    Public Function _
        dbCmdInsertDocumentosResincronizar(ByVal iIdExpediente As Integer,
                                           ByVal iIdDocumento As Integer,
                                           ByVal iIdEstadoReSincronizacion As Byte,
                                           ByVal dtFechaMarcado As Date,
                                           ByVal iIdColegiado As Number,
                                           ByVal oAuditValues As Object()) As IDbCommand
        ' Builds an INSERT that adds a resynchronisation mark for one document, with its state,
        ' mark date and colegiado.
        Dim objStrBuilder As StringBuilder
        Dim objDbCommand As IDbCommand

        Try

            Dim sSqlAudit = ""
            Dim sSqlAuditValues = ""
            ' The column names and the values come from two separate Audit calls, which must list
            ' the same columns in the same order. When audit columns are absent, both strings stay
            ' empty and the statement has five columns and five values.
            If Audit.IsAuditColumnsPresent Then
                sSqlAudit = Audit.GetSqlInsertIntoStringForAuditColumns()
                sSqlAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If


            objStrBuilder = New StringBuilder(835)
            ' The five fixed columns and the five literals appended below are matched by position,
            ' so adding or moving a column here needs the same change in the VALUES part.
            objStrBuilder.Append("INSERT INTO Documentos_Resincronizar (id_expediente ")
            objStrBuilder.Append(", id_documento , id_estado_resincronizacion , fecha_marcado, id_Colegiado  ")
            ' This code puts only spaces around the audit text, so any comma separating it from
            ' id_Colegiado must come from what Audit returns; the same holds for the values after
            ' the colegiado literal.
            objStrBuilder.Append(" " & sSqlAudit & ")")
            objStrBuilder.Append("VALUES ( ")

            objStrBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            objStrBuilder.Append(" , ")
            objStrBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            objStrBuilder.Append(" , ")
            objStrBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstadoReSincronizacion))
            objStrBuilder.Append(" , ")
            objStrBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaMarcado))
            objStrBuilder.Append(" , ")
            objStrBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            objStrBuilder.Append(" ")
            objStrBuilder.Append(" " & sSqlAuditValues)
            objStrBuilder.Append(") ")

            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function

    ''' <summary>
    ''' Se prepara la consulta que Elimina el intento de resincronizacion.
    ''' </summary>
    Public Function _
        dbCmdDeleteDocumentosResincronizar(ByVal iIdExpediente As Integer,
                                           ByVal iIdDocumento As Integer) As IDbCommand
        ' Builds a DELETE that removes every Documentos_Resincronizar row for the expediente and
        ' document pair; if no such row exists, the statement affects none.
        Dim objStrBuilder As StringBuilder
        Dim objDbCommand As IDbCommand

        Try
            objStrBuilder = New StringBuilder(142)
            objStrBuilder.Append("Delete Documentos_Resincronizar ")
            objStrBuilder.Append("WHERE id_expediente= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & "")
            objStrBuilder.Append(" AND id_documento= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & "")
            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function


    ''' <summary>
    ''' Se prepara la consulta que actualiza los valores del marcado.
    ''' </summary>
    Public Function _
        dbCmdUpdateDocumentosResincronizar(ByVal iIdExpedienteOriginal As Integer,
                                           ByVal iIdDocumentoOriginal As Integer,
                                           ByVal iIdExpediente As Integer,
                                           ByVal iIdDocumento As Integer,
                                           ByVal iIdEstadoResincronizar As Byte,
                                           ByVal dtFechaMarcado As Date,
                                           ByVal iIdColegiado As Number,
                                           ByVal oAuditUpdate As Object()) As IDbCommand
        ' Builds an UPDATE that finds the mark by the original expediente and document ids and
        ' overwrites every field, including both ids, so a mark can be moved to another document
        ' in one statement.
        Dim objStrBuilder As StringBuilder
        Dim objDbCommand As IDbCommand

        Try
            objStrBuilder = New StringBuilder(295)
            Dim sSqlAudit = ""
            If Audit.IsAuditColumnsPresent Then
                sSqlAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            objStrBuilder.Append("UPDATE Documentos_Resincronizar SET ")
            objStrBuilder.Append(" id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & "")
            objStrBuilder.Append(" ,Id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & "")
            objStrBuilder.Append(" ,Id_estado_resincronizacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstadoResincronizar) & "")
            objStrBuilder.Append(" ,Fecha_Marcado = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaMarcado) & "")
            objStrBuilder.Append(" ,id_colegiado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & "")
            ' The audit assignments sit after id_colegiado and before the WHERE, so they extend
            ' the SET list.
            objStrBuilder.Append(sSqlAudit)
            ' The original ids go through StringBuilder.Append(Integer) as plain digits rather
            ' than through QueryLiteral. For an original pair of 10 and 3 moved to 12 and 3, the
            ' text ends with " WHERE id_expediente = 10 AND id_documento = 3".
            objStrBuilder.Append(" WHERE id_expediente = ")
            objStrBuilder.Append(iIdExpedienteOriginal)
            objStrBuilder.Append(" AND id_documento = ")
            objStrBuilder.Append(iIdDocumentoOriginal)

            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function

    ''' <summary>
    ''' Se prepara la consulta que selecciona los documentos re-sincronizados
    ''' </summary>
    Public Function _
        dbCmdSelectDocumentosReSincronizar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, dtFechaInicial As Object, dtFechaFinal As Object) As IDbCommand
        ' Builds a SELECT over the resynchronisation marks, with optional filters by expediente,
        ' date range and document. It joins Expedientes to build a readable document code.
        Dim objStrBuilder As StringBuilder
        Dim objDbCommand As IDbCommand

        Try
            objStrBuilder = New StringBuilder(295)

            ' Documento_Codigo joins the expediente code, a comma and the document id. When the
            ' LEFT OUTER JOIN finds no expediente, ISNULL turns the code into an empty string, so
            ' document 7 shows as ", 7" instead of the whole value becoming null.
            objStrBuilder.Append("SELECT r.id_expediente,r.id_Documento, Isnull(Expediente_Codigo,'')+', '+ convert(varchar,r.id_documento) as Documento_Codigo,")
            objStrBuilder.Append(" Id_Estado_ReSincronizacion,Fecha_marcado, Id_colegiado ")
            objStrBuilder.Append(" FROM Documentos_ReSincronizar r LEFT OUTER JOIN ")
            objStrBuilder.Append(" Expedientes e ON r.Id_Expediente = e.Id_Expediente ")
            ' The fixed condition on id_documento gives every optional filter below an existing
            ' WHERE to attach its AND to, and it leaves out rows whose document id is zero or
            ' negative.
            objStrBuilder.Append(" WHERE r.id_documento>0 ")
            ' An expediente id of zero or less applies no expediente filter, so marks from every
            ' expediente are returned.
            If iIdExpediente > 0 Then
                objStrBuilder.Append(" AND r.id_Expediente= ")
                objStrBuilder.Append(iIdExpediente)
            End If
            ' Nothing means no bound. Any other value goes through CDate, so a value that cannot
            ' be converted raises an exception that ends in LogSavedException. Both bounds are
            ' inclusive.
            If dtFechaInicial IsNot Nothing Then
                objStrBuilder.Append(" AND r.fecha_marcado>= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(dtFechaInicial)))
            End If
            If dtFechaFinal IsNot Nothing Then
                objStrBuilder.Append(" AND r.fecha_marcado<= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(dtFechaFinal)))
            End If
            ' With a positive document id, rows are ordered by expediente and document; without
            ' one, the most recently marked rows come first.
            If iIdDocumento > 0 Then
                objStrBuilder.Append(" AND r.id_documento= ")
                objStrBuilder.Append(iIdDocumento)
                objStrBuilder.Append(" order by r.id_expediente, r.id_Documento")
            Else
                objStrBuilder.Append(" order by fecha_marcado desc")
            End If
            ' The filters are appended in a fixed order, and the ORDER BY is always added last, so
            ' any new filter must go before the document branch.
            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)

        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function

    ''' <summary>
    ''' Se prepara la consulta que selecciona los documentos estados resincronizar
    ''' </summary>
    Public Function _
        dbCmdSelectDocumentosEstadosReSincronizar() As IDbCommand
        ' Builds a parameterless SELECT over the resynchronisation state types that keeps only
        ' rows whose Fecha_Final is null.
        Dim objStrBuilder As StringBuilder
        Dim objDbCommand As IDbCommand

        Try
            objStrBuilder = New StringBuilder(295)

            ' SELECT * returns whatever columns the table has, so any reader of this result that
            ' works by column position depends on the table's column order.
            objStrBuilder.Append("SELECT * ")
            objStrBuilder.Append(" FROM Tipos_Documentos_Estados_ReSincronizacion")
            objStrBuilder.Append(" WHERE Fecha_Final is null ")

            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function

#End Region


#Region "Auditoria - Registro documental"

    ''' <summary>
    ''' Builds an UPDATE that sets ultima_modificacion_fecha to the database server time on every
    ''' tp_trabajos_profesionales_expedientes row of the expediente. The id is written with
    ''' ToString, not through QueryLiteral.
    ''' </summary>
    Public Function m_dbCmdUpdateAuditoriaTpTrabajosProfesionalesExpedientes(ByVal iIdExpediente As Integer) As IDbCommand
        Dim objStrBuilder As New StringBuilder(556)
        Dim objDbCommand As IDbCommand

        Try

            objStrBuilder.Append(" update  tp_trabajos_profesionales_expedientes set ultima_modificacion_fecha=getdate() ")
            objStrBuilder.Append(" FROM tp_trabajos_profesionales_expedientes ")
            objStrBuilder.Append("WHERE id_expediente=" & iIdExpediente.ToString)

            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            ' Unlike the functions in the earlier regions, these pass the exception message to the
            ' log call as a second argument.
            SaveErrorInLogFile(ex, ex.Message)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function

    ''' <summary>
    ''' Stamps the trabajos profesionales linked to the expediente. The join on
    ''' Id_Trabajo_Profesional uses the link table to reach each work with a row for that
    ''' expediente, and only TP_Trabajos_Profesionales is updated.
    ''' </summary>
    Public Function m_dbCmdUpdateAuditoriaTpTrabajosProfesionales(ByVal iIdExpediente As Integer) As IDbCommand
        Dim objStrBuilder As New StringBuilder(556)
        Dim objDbCommand As IDbCommand

        Try

            objStrBuilder.Append(" update  TP_Trabajos_Profesionales set TP_Trabajos_Profesionales.ultima_modificacion_fecha=getdate() ")
            objStrBuilder.Append(" FROM   TP_Trabajos_Profesionales INNER JOIN ")
            objStrBuilder.Append(" TP_Trabajos_Profesionales_Expedientes ON  ")
            objStrBuilder.Append(" TP_Trabajos_Profesionales.Id_Trabajo_Profesional = TP_Trabajos_Profesionales_Expedientes.Id_Trabajo_Profesional ")
            objStrBuilder.Append("WHERE id_expediente=" & iIdExpediente.ToString)

            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex, ex.Message)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function


    ''' <summary>
    ''' Stamps the ramas that hold documents of the expediente, which it finds by joining
    ''' TP_Ramas_Documentos on Id_Rama.
    ''' </summary>
    Public Function m_dbCmdUpdateAuditoriaTpRamas(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim objStrBuilder As New StringBuilder(556)
        Dim objDbCommand As IDbCommand

        Try

            objStrBuilder.Append(" update Tp_ramas set Tp_ramas.ultima_modificacion_fecha=getdate() ")
            objStrBuilder.Append("FROM tp_ramas ")
            objStrBuilder.Append(" TP_Ramas INNER JOIN ")
            objStrBuilder.Append(" TP_Ramas_Documentos ON TP_Ramas.Id_Rama = TP_Ramas_Documentos.Id_Rama ")

            objStrBuilder.Append("WHERE id_expediente=" & iIdExpediente.ToString & " ")
            ' A document id of zero or less keeps the filter at expediente level, so every rama
            ' with a document of that expediente is stamped; a positive id narrows it to that
            ' document's ramas.
            If iIdDocumento > 0 Then
                objStrBuilder.Append(" And id_documento=" & iIdDocumento.ToString)
            End If
            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex, ex.Message)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function


    ''' <summary>
    ''' Stamps the rama-document link rows directly, either for the whole expediente or, with a
    ''' positive document id, for one document only.
    ''' </summary>
    Public Function m_dbCmdUpdateAuditoriaTpRamasDocumentos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim objStrBuilder As New StringBuilder(556)
        Dim objDbCommand As IDbCommand

        Try

            objStrBuilder.Append(" UPDATE  tp_ramas_documentos set tp_ramas_documentos.ultima_modificacion_fecha=getdate() ")
            objStrBuilder.Append("FROM tp_ramas_documentos ")

            objStrBuilder.Append("WHERE id_expediente=" & iIdExpediente.ToString & " ")
            If iIdDocumento > 0 Then
                objStrBuilder.Append(" And id_documento=" & iIdDocumento.ToString)
            End If
            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex, ex.Message)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function


    ''' <summary>
    ''' Joins ramas to their document links and then to their versions, so every version of a rama
    ''' holding a matching document is stamped.
    ''' </summary>
    Public Function m_dbCmdUpdateAuditoriaTpVersiones(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim objStrBuilder As New StringBuilder(556)
        Dim objDbCommand As IDbCommand

        Try

            objStrBuilder.Append(" UPDATE tp_versiones  set tp_versiones.ultima_modificacion_fecha=getdate() ")
            objStrBuilder.Append(" FROM TP_Ramas INNER JOIN ")
            objStrBuilder.Append(" TP_Ramas_Documentos ON TP_Ramas.Id_Rama = TP_Ramas_Documentos.Id_Rama INNER JOIN  ")
            objStrBuilder.Append(" TP_Versiones ON TP_Ramas.Id_Rama = TP_Versiones.Id_Rama ")

            objStrBuilder.Append("WHERE id_expediente=" & iIdExpediente.ToString & " ")
            ' The optional document filter works as in the ramas update: zero or less covers the
            ' whole expediente.
            If iIdDocumento > 0 Then
                objStrBuilder.Append(" And id_documento=" & iIdDocumento.ToString)
            End If
            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex, ex.Message)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function


    ''' <summary>
    ''' Extends the versions join one step further to the documentary structure rows of each version
    ''' and stamps those rows for the matched ramas.
    ''' </summary>
    Public Function m_dbCmdUpdateAuditoriaTpVersionesEstructuras(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim objStrBuilder As New StringBuilder(556)
        Dim objDbCommand As IDbCommand

        Try

            objStrBuilder.Append(" UPDATE tp_versiones_Estructura_Documental set tp_versiones_Estructura_Documental.ultima_modificacion_fecha=getdate() ")
            objStrBuilder.Append(" FROM  TP_Ramas INNER JOIN ")
            objStrBuilder.Append(" TP_Ramas_Documentos ON TP_Ramas.Id_Rama = TP_Ramas_Documentos.Id_Rama INNER JOIN ")
            objStrBuilder.Append(" TP_Versiones ON TP_Ramas.Id_Rama = TP_Versiones.Id_Rama INNER JOIN ")
            objStrBuilder.Append(" TP_Versiones_Estructura_Documental ON TP_Versiones.Id_Version = TP_Versiones_Estructura_Documental.Id_Version ")

            objStrBuilder.Append("WHERE id_expediente=" & iIdExpediente.ToString & " ")
            If iIdDocumento > 0 Then
                objStrBuilder.Append(" And id_documento=" & iIdDocumento.ToString)
            End If
            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex, ex.Message)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function


    ''' <summary>
    ''' Stamps the actions of the documentary structures chosen by the caller. sIdsEstructuras is
    ''' appended verbatim after the join, so it must be a complete filter clause that includes its
    ''' own WHERE.
    ''' </summary>
    Public Function m_dbCmdUpdateAuditoriaTpAccionesEstructuras(ByVal sIdsEstructuras As String) As IDbCommand
        Dim objStrBuilder As New StringBuilder(556)
        Dim objDbCommand As IDbCommand

        Try

            objStrBuilder.Append("update  Tp_Acciones_Estructura_Documental set Tp_Acciones_Estructura_Documental.ultima_modificacion_fecha=getdate() ")
            objStrBuilder.Append(" FROM ( estructura_documental ")
            objStrBuilder.Append("INNER JOIN Tp_Acciones_Estructura_Documental ON estructura_documental.id_estructura ")
            objStrBuilder.Append("= Tp_Acciones_Estructura_Documental.id_estructura ) ")
            ' An empty string produces "Where 1=0", and so does Nothing, because Visual Basic
            ' treats it as equal to "". The command then matches no rows instead of updating every
            ' action.
            If sIdsEstructuras <> "" Then
                objStrBuilder.Append(sIdsEstructuras)
            Else
                objStrBuilder.Append(" Where 1=0 ")
            End If

            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex, ex.Message)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function

    ''' <summary>
    ''' Has the same shape as the actions update, but the join uses id_estructura_padre, so it
    ''' stamps phases whose parent structure matches the caller's clause rather than phases of the
    ''' structure itself.
    ''' </summary>
    Public Function m_dbCmdUpdateAuditoriaTpFasesEstructuraDocumental(ByVal sIdsEstructuras As String) As IDbCommand
        Dim objStrBuilder As New StringBuilder(556)
        Dim objDbCommand As IDbCommand

        Try

            objStrBuilder.Append(" update Tp_fases_Estructura_documental set Tp_fases_Estructura_documental.ultima_modificacion_fecha= getdate() ")
            objStrBuilder.Append(" FROM ( estructura_documental ")
            objStrBuilder.Append("INNER JOIN Tp_fases_Estructura_Documental ON estructura_documental.id_estructura ")
            objStrBuilder.Append("= Tp_fases_Estructura_Documental.id_estructura_padre ) ")
            ' As in the actions update, an empty or Nothing clause yields "Where 1=0" and the
            ' update affects no rows.
            If sIdsEstructuras <> "" Then
                objStrBuilder.Append(sIdsEstructuras)
            Else
                objStrBuilder.Append(" Where 1=0 ")
            End If

            objDbCommand = Database.Item("DBCentral").NewCommand(objStrBuilder.ToString)
        Catch ex As Exception
            If objDbCommand IsNot Nothing Then
                objDbCommand.Dispose()
                objDbCommand = Nothing
            End If

            SaveErrorInLogFile(ex, ex.Message)
            Throw New LogSavedException
        Finally
            objStrBuilder = Nothing
        End Try

        Return objDbCommand
    End Function

#End Region
End Module
