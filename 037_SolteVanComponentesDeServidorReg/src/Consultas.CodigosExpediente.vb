' Builds SQL statement text for the database registered as DBCentral and wraps each statement in
' an unexecuted IDbCommand for expedientes, their documents, update-tracking rows, staging rows,
' attributes and delegation codes. Each function fills a StringBuilder, passes values through that
' database's QueryLiteral helpers (some integers are appended directly), and for some writes adds
' the audit fragments supplied by Audit. The functions share no state and can be called in any
' order; the caller executes the returned command, disposes it and owns any transaction around it.
' Any failure while building is written to the server log and surfaced as LogSavedException.
Imports System.Text
Imports Generic
Imports Generic.Databases


Partial Public Module Consultas


    ''' <summary>
    ''' Builds an UPDATE that sets expediente_codigo_archivo on the expediente whose id_expediente
    ''' matches. The new code is quoted by QueryLiteral.FromString, so escaping is left to the
    ''' database helper. Nothing is executed here.
    ''' </summary>
    Function dbCmdUpdateExpedienteCodigoArchivo(ByVal iIdExpediente As Integer, _
                                                    ByVal sExpedienteCodigoArchivo As String, _
                                                    ByVal oAuditUpdate() As Object) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try

            ' 295 is only the initial capacity; the builder grows if the statement turns out
            ' longer.
            sql = New StringBuilder(295)

            Dim sAuditUpdate As String = ""
            ' The audit assignments are added only when Audit reports audit columns present;
            ' otherwise the fragment stays empty and the statement touches just the one column.
            ' oAuditUpdate is passed on unchanged, so its layout is whatever
            ' GetSqlUpdateValuesStringForAuditColumns expects.
            If Audit.IsAuditColumnsPresent() Then
                sAuditUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            sql.Append("UPDATE expedientes Set expediente_codigo_archivo = " & Database("DBCentral").QueryLiteral.FromString(sExpedienteCodigoArchivo))
            ' The audit fragment goes between the new value and WHERE exactly as Audit returns it;
            ' this code adds no comma or space around it.
            sql.Append(sAuditUpdate)
            ' Filtering on id_expediente limits the update to that expediente; an id with no row
            ' makes the statement affect zero rows rather than fail.
            sql.Append("WHERE id_expediente= " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")

            ' Creating the command is the last step of the Try, so a command is returned only once
            ' the whole text has been built.
            dbCmd = Database("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' The original exception goes only to the server log file; callers receive a
            ' LogSavedException in its place, so its details must be read from the log.
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            ' Only drops the local reference; the command built from it is unaffected.
            sql = Nothing
        End Try

        ' On success the command is returned unexecuted; executing and disposing it is up to the
        ' caller.
        Return dbCmd
    End Function
    ''' <summary>
    ''' Same shape as the archive-code update, but writes fecha_entrada through
    ''' QueryLiteral.FromDateTime, so the date literal format comes from the DBCentral helper. The
    ''' whole Date value, time part included, is handed to that helper.
    ''' </summary>
    Function dbCmdUpdateExpedienteFechaEntrada(ByVal iIdExpediente As Integer, _
                                                 ByVal dtFechaEntrada As Date, _
                                                 ByVal oAuditUpdate() As Object) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try

            sql = New StringBuilder(295)

            Dim sAuditUpdate As String = ""
            If Audit.IsAuditColumnsPresent() Then
                sAuditUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            sql.Append("UPDATE expedientes Set fecha_entrada = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaEntrada))
            sql.Append(sAuditUpdate)
            sql.Append("WHERE id_expediente= " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")

            dbCmd = Database("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Unlike the other date update this targets the documentos table, and iIdTrabajo is matched
    ''' against id_documento. Both conditions are required, so a document id only matches inside the
    ''' given expediente: (10, 3, d) gives WHERE id_expediente= 10 and id_documento= 3.
    ''' </summary>
    Function dbCmdUpdateTrabajoFechaEntrada(ByVal iIdExpediente As Integer, _
                                                ByVal iIdTrabajo As Integer, _
                                                ByVal dtFechaEntrada As Date, _
                                                ByVal oAuditUpdate() As Object) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try

            sql = New StringBuilder(295)

            Dim sAuditUpdate As String = ""
            If Audit.IsAuditColumnsPresent() Then
                sAuditUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            sql.Append("UPDATE documentos Set fecha_entrada = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaEntrada))
            sql.Append(sAuditUpdate)
            sql.Append("WHERE id_expediente= " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            ' The leading "and" depends on the previous line ending in a space.
            sql.Append("and id_documento= " & Database("DBCentral").QueryLiteral.FromNumber(iIdTrabajo) & " ")

            dbCmd = Database("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Same shape as the archive-code update but writes expediente_codigo; the four single-column
    ''' updates above differ only in table, column, key and literal helper.
    ''' </summary>
    Function dbCmdUpdateExpedienteCodigo(ByVal iIdExpediente As Integer, _
                                                 ByVal sExpedienteCodigo As String, _
                                                 ByVal oAuditUpdate() As Object) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try

            sql = New StringBuilder(295)

            Dim sAuditUpdate As String = ""
            If Audit.IsAuditColumnsPresent() Then
                sAuditUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            sql.Append("UPDATE expedientes Set expediente_codigo = " & Database("DBCentral").QueryLiteral.FromString(sExpedienteCodigo))
            sql.Append(sAuditUpdate)
            sql.Append("WHERE id_expediente= " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")

            dbCmd = Database("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function

#Region " Notificaciones "

    ''' <summary>
    ''' Returns every column of each expedientes row whose id_objeto_unico_avisable matches. Nothing
    ''' here limits the result to one row, so the caller has to cope with zero or several.
    ''' </summary>
    Function dbCmdSelectExpedienteAvisable(ByVal iIdObjetoUnicoAvisable As Integer) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try

            sSQL = New StringBuilder(169)

            sSQL.Append("SELECT * ")
            sSQL.Append("FROM expedientes ")
            sSQL.Append("WHERE id_objeto_unico_avisable = ")
            ' The id is the last piece of the statement, so no trailing space is needed.
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdObjetoUnicoAvisable))

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

#Region "Actualizaciones"
    ''' <summary>
    ''' Overwrites both the esperando_importacion flag and fecha_ultima_actualizacion of the
    ''' expediente's tracking row. This only updates: if no row exists yet nothing changes, and
    ''' dbCmdInsertActualizacionesExpedientes is what creates it.
    ''' </summary>
    Function dbCmdUpdateActualizacionesExpedientes(ByVal iIdExpediente As Integer, _
                                       ByVal bEsperandoImportacion As Boolean, ByVal dtUlimaFechamodificacion As Date) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try

            sql = New StringBuilder(166)

            sql.Append("UPdate actualizaciones_expedientes SET esperando_importacion = ")
            ' The Boolean becomes the literal 1 or 0, followed by the comma that separates it from
            ' the next assignment; True yields "esperando_importacion =  1 ,
            ' fecha_ultima_actualizacion = ...".
            If (bEsperandoImportacion) Then
                sql.Append(" 1 ,")
            Else
                sql.Append(" 0 ,")
            End If

            sql.Append(" fecha_ultima_actualizacion = ")
            sql.Append(Database("DBCentral").QueryLiteral.FromDateTime(dtUlimaFechamodificacion))


            ' The id is concatenated with & rather than QueryLiteral; an Integer turns into plain
            ' digits with an optional minus sign, so it needs no quoting.
            sql.Append(" WHERE id_expediente = " & iIdExpediente)

            dbCmd = Database("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Identical to dbCmdUpdateActualizacionesExpedientes except that the date goes to
    ''' fecha_ultima_actualizacion_Servidor; fecha_ultima_actualizacion is left untouched, but the
    ''' flag is still overwritten.
    ''' </summary>
    Function dbCmdUpdateActualizacionesExpedientesServidor(ByVal iIdExpediente As Integer, _
                                       ByVal bEsperandoImportacion As Boolean, ByVal dtUlimaFechamodificacion As Date) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try

            sql = New StringBuilder(166)

            sql.Append("UPdate actualizaciones_expedientes SET esperando_importacion = ")
            If (bEsperandoImportacion) Then
                sql.Append(" 1 ,")
            Else
                sql.Append(" 0 ,")
            End If

            sql.Append(" fecha_ultima_actualizacion_Servidor = ")
            sql.Append(Database("DBCentral").QueryLiteral.FromDateTime(dtUlimaFechamodificacion))


            sql.Append(" WHERE id_expediente = " & iIdExpediente)

            dbCmd = Database("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Inserts one tracking row for a single document of an expediente. The VALUES list follows the
    ''' column list order: expediente, document, flag, date. What happens on a duplicate pair
    ''' depends on the table's constraints, not on this code.
    ''' </summary>
    Function dbCmdInsertActualizacionesDocumentos(ByVal iIdExpediente As Integer, _
                                                         ByVal iIdDocumento As Integer, _
                                                    ByVal bEsperandoImportacion As Boolean, _
                                                       ByVal dtUlimaFechamodificacion As Date) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try

            sql = New StringBuilder(166)

            sql.Append("INSERT INTO actualizaciones_documentos (id_expediente,id_documento,esperando_importacion,fecha_ultima_actualizacion) ")
            ' For (7, 12, False, d) the text becomes "Values ( 7,12, 0 ,<date literal> )", with
            ' the ids appended directly as integers.
            sql.Append(" Values ( " & iIdExpediente & "," & iIdDocumento & ",")
            If (bEsperandoImportacion) Then
                sql.Append(" 1 ,")
            Else
                sql.Append(" 0 ,")
            End If

            sql.Append(Database("DBCentral").QueryLiteral.FromDateTime(dtUlimaFechamodificacion))
            sql.Append(" )")


            dbCmd = Database("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Creates the tracking row for an expediente. The server-side date column is written only when
    ''' a real date is given, so one function covers both the client-only and the client-plus-server
    ''' cases.
    ''' </summary>
    Function dbCmdInsertActualizacionesExpedientes(ByVal iIdExpediente As Integer, _
                                          ByVal bEsperandoImportacion As Boolean, _
                                          ByVal dtUltimaFechaModificacion As Date, _
                                           ByVal dtUltimaFechaModificacionServidor As Date) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try

            sql = New StringBuilder(166)

            sql.Append("INSERT INTO actualizaciones_expedientes (id_expediente,esperando_importacion,fecha_ultima_actualizacion")
            ' Comparing a Date with Nothing compares it with the default Date value, so an unset
            ' date leaves fecha_ultima_actualizacion_servidor out of the insert and to whatever
            ' default the table has.
            If dtUltimaFechaModificacionServidor <> Nothing Then
                sql.Append(",fecha_ultima_actualizacion_servidor")
            End If
            ' The id is appended directly as an integer, like the other tracking statements.
            sql.Append(") Values ( " & iIdExpediente & ",")
            If (bEsperandoImportacion) Then
                sql.Append(" 1 ,")
            Else
                sql.Append(" 0 ,")
            End If
            sql.Append(Database("DBCentral").QueryLiteral.FromDateTime(dtUltimaFechaModificacion))
            ' This test must stay identical to the one on the column list; if they differed, the
            ' column and value counts would no longer match and the insert would fail.
            If dtUltimaFechaModificacionServidor <> Nothing Then
                sql.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(dtUltimaFechaModificacionServidor))
            End If
            sql.Append(" )")

            dbCmd = Database("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function

#End Region

#End Region

#Region "Trabajo con el original  de estudio"

    ''' <summary>
    ''' Reads the staging rows in Expedientes_Sincronizando for one colegiado and one study code.
    ''' The same two-part WHERE appears in dbCmdDeleteExpedienteSincronizandoImportado and
    ''' dbCmdSelectDocumentosIncorrectos, so all three address exactly the same rows.
    ''' </summary>
    Function dbCmdSelectExpedienteSincronizando(ByVal sCodExpedienteEstudio As String, ByVal inumColegiado As Integer) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try

            sSQL = New StringBuilder()

            sSQL.Append("SELECT * ")
            sSQL.Append("FROM Expedientes_Sincronizando ")
            sSQL.Append("WHERE (Id_Colegiado = ")
            ' Each condition is closed in parentheses right after its literal, giving "WHERE
            ' (Id_Colegiado = n) AND (Expediente_Codigo_Estudio = 'x')".
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(inumColegiado) & ") ")
            sSQL.Append("AND (Expediente_Codigo_Estudio = ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromString(sCodExpedienteEstudio) & ")")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Joins the expediente to its Documentos_Colegiados rows and takes the lowest Id_Colegiado
    ''' among them, together with the expediente's study code. Since the filter is a single id and
    ''' the grouping is on that expediente's code, at most one row comes back; with no
    ''' Documentos_Colegiados rows the inner join yields none. If colegiados 9 and 5 are linked, the
    ''' result is 5.
    ''' </summary>
    Function dbCmdSelectCodigoYColegiadoExpediente(ByVal iIdExpediente As Integer) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try

            sSQL = New StringBuilder()

            ' The alias keeps the aggregate readable as Id_Colegiado; without it the column has no
            ' name.
            sSQL.Append("SELECT MIN(Documentos_Colegiados.Id_Colegiado) As Id_Colegiado, ")
            sSQL.Append("Expedientes.Expediente_Codigo_Estudio ")
            sSQL.Append("FROM Documentos_Colegiados ")
            sSQL.Append("INNER JOIN Expedientes ON Documentos_Colegiados.Id_Expediente = Expedientes.Id_Expediente ")
            sSQL.Append("WHERE (Expedientes.Id_Expediente = ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & ") ")
            sSQL.Append("GROUP BY Expedientes.Expediente_Codigo_Estudio ")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Looks up by study code instead of id and covers every expediente sharing that code. Because
    ''' there is an aggregate and no GROUP BY, the query always returns exactly one row, whose
    ''' single unnamed column is NULL when nothing matches.
    ''' </summary>
    Function dbCmdSelectColegiadoExpediente(ByVal sCodExpedienteEstudio As String) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try

            sSQL = New StringBuilder()

            sSQL.Append("SELECT MIN(Documentos_Colegiados.Id_Colegiado) ")
            sSQL.Append("FROM Expedientes ")
            sSQL.Append("INNER JOIN Documentos_Colegiados ON Expedientes.Id_Expediente = Documentos_Colegiados.Id_Expediente ")
            sSQL.Append("WHERE (Expedientes.Expediente_Codigo_Estudio = ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromString(sCodExpedienteEstudio) & ")")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Deletes every staging row for the colegiado and study code, with the same WHERE as the
    ''' select above.
    ''' </summary>
    Function dbCmdDeleteExpedienteSincronizandoImportado(ByVal sCodExpediente As String, ByVal iNumColegiado As Integer) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try

            sSQL = New StringBuilder()

            sSQL.Append("DELETE FROM Expedientes_Sincronizando ")
            sSQL.Append("WHERE (Id_Colegiado = ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iNumColegiado) & ")")
            sSQL.Append(" AND (Expediente_Codigo_Estudio = ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromString(sCodExpediente) & ")")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns only Id_Documento, one per staging row for the pair. Those ids can be read only
    ''' before dbCmdDeleteExpedienteSincronizandoImportado runs for the same pair, since that delete
    ''' removes the same rows.
    ''' </summary>
    Function dbCmdSelectDocumentosIncorrectos(ByVal sCodExpediente As String, ByVal iNumColegiado As Integer) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try

            sSQL = New StringBuilder()

            sSQL.Append("SELECT Id_Documento FROM Expedientes_Sincronizando ")
            sSQL.Append("WHERE (Id_Colegiado = ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iNumColegiado) & ")")
            sSQL.Append(" AND (Expediente_Codigo_Estudio = ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromString(sCodExpediente) & ")")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function


#End Region

    ''' <summary>
    ''' Reads the flag from the expediente's tracking row; if no row was ever inserted, the reader
    ''' gets no rows rather than a 0.
    ''' </summary>
    Function dbCmdSelectEsperandoImportacionExpediente(ByVal iIdExpediente As Integer) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try

            sSQL = New StringBuilder(166)

            sSQL.Append("Select esperando_importacion from actualizaciones_expedientes  ")
            sSQL.Append(" where id_Expediente = " & iIdExpediente & " ")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function


#Region "Identificador primer mandato"

    ''' <summary>
    ''' utilizado para bloquear
    ''' </summary>
    ''' <param name="sCodigoEstudio">String</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function dbCmdSelectIdExpedienteCodigoEstudio(ByVal sCodigoEstudio As String) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sql = New StringBuilder()
            sql.Append("SELECT id_expediente ")
            sql.Append("FROM Expedientes ")
            ' Equality match on expediente_codigo_estudio; nothing here enforces that the code is
            ' unique, so the reader may see zero, one or several ids.
            sql.Append("WHERE expediente_codigo_estudio = " & Database("DBCentral").QueryLiteral.FromString(sCodigoEstudio) & " ")

            dbCmd = Database("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function
    Function dbCmdSelectIdExpedienteCodigo(ByVal sCodigoExpediente As String) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sql = New StringBuilder()
            sql.Append("SELECT id_expediente ")
            sql.Append("FROM Expedientes ")
            ' Same lookup keyed on expediente_codigo, the column written by
            ' dbCmdUpdateExpedienteCodigo.
            sql.Append("WHERE expediente_codigo = " & Database("DBCentral").QueryLiteral.FromString(sCodigoExpediente) & " ")

            dbCmd = Database("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function
    Function dbCmdSelectIdExpedienteCodigoArchivo(ByVal sCodigoExpediente As String) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sql = New StringBuilder()
            sql.Append("SELECT id_expediente ")
            sql.Append("FROM Expedientes ")
            ' Same lookup keyed on expediente_codigo_archivo, the column written by
            ' dbCmdUpdateExpedienteCodigoArchivo.
            sql.Append("WHERE expediente_codigo_archivo = " & Database("DBCentral").QueryLiteral.FromString(sCodigoExpediente) & " ")

            dbCmd = Database("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Integer overload: given a delegation entity id it returns that delegation's
    ''' codigo_delegacion.
    ''' </summary>
    Function dbCmdSelectCodigoDelegacion(ByVal iIdDelegacion As Integer) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sql = New StringBuilder(122)
            sql.Append("SELECT codigo_delegacion ")
            sql.Append("FROM datos_entidades_colegios_delegaciones ")
            sql.Append("WHERE id_entidad_delegacion = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDelegacion) & " ")

            dbCmd = Database("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' String overload with the same name but the opposite direction: given a codigo_delegacion it
    ''' returns id_entidad_delegacion. Visual Basic picks the overload from the argument's type, so
    ''' passing a String instead of an Integer changes which column comes back.
    ''' </summary>
    Function dbCmdSelectCodigoDelegacion(ByVal sCodDelegacion As String) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sql = New StringBuilder(122)
            sql.Append("SELECT id_entidad_delegacion ")
            sql.Append("FROM datos_entidades_colegios_delegaciones ")
            sql.Append("WHERE codigo_delegacion = " & Database("DBCentral").QueryLiteral.FromString(sCodDelegacion) & " ")

            dbCmd = Database("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Inserts one attribute value for an expediente into Expedientes_Atributos, with the value
    ''' quoted by FromString and optional audit columns.
    ''' </summary>
    Function dbCmdInsertAtributosExpediente(ByVal iIdExpediente As Integer, ByVal iIdAtributo As Integer, ByVal sValor As String, ByVal oAuditValues() As Object) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sql = New StringBuilder(110)

            Dim sAuditColumnsIntoInsert As String = ""
            Dim sAuditColumnsValuesInsert As String = ""
            ' Both audit fragments come from the same branch, so the column list and the value
            ' list gain their audit entries together or not at all.
            If Audit.IsAuditColumnsPresent Then
                sAuditColumnsIntoInsert = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditColumnsValuesInsert = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' The audit column names follow Valor and the audit values follow the value literal,
            ' both exactly as Audit returns them; their count and order have to match for the
            ' insert to be valid.
            sql.Append("Insert into Expedientes_Atributos (Id_Expediente,id_Atributo,Valor " & sAuditColumnsIntoInsert & ")")
            sql.Append("VALUES ( " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & ", " & Database("DBCentral").QueryLiteral.FromNumber(iIdAtributo) & ", " & Database("DBCentral").QueryLiteral.FromString(sValor) & sAuditColumnsValuesInsert & ") ")

            dbCmd = Database("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Overwrites Valor for one (expediente, attribute) pair; it does not insert, so a missing pair
    ''' gives zero affected rows and dbCmdInsertAtributosExpediente has to be used instead.
    ''' </summary>
    Function dbCmdUpdateAtributosExpediente(ByVal iIdExpediente As Integer, ByVal iIdAtributo As Integer, ByVal sValor As String, ByVal oAuditValues() As Object) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            ' Here the audit fragment is built before the StringBuilder is created; this ordering
            ' does not change the resulting text.
            Dim sAuditUpdate As String = ""

            If Audit.IsAuditColumnsPresent Then
                sAuditUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            sql = New StringBuilder(106)

            sql.Append("UPDATE Expedientes_Atributos ")
            ' Unlike the other updates, this one puts a space on each side of the audit fragment
            ' before WHERE.
            sql.Append("Set Valor = " & Database("DBCentral").QueryLiteral.FromString(sValor) & " " & sAuditUpdate & " " & _
                            " WHERE Id_Expediente= " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " AND id_Atributo= " & Database("DBCentral").QueryLiteral.FromNumber(iIdAtributo))

            dbCmd = Database("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Finds the highest sequence number used in archive codes that match the given prefix text.
    ''' </summary>
    Function dbCmdSelectUltimoCodigoDelegacion(ByVal sCodDelConYY As String) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sql = New StringBuilder(106)
            ' SUBSTRING is 1-based, so start 5 and length 6 take six characters from the fifth on,
            ' and CONVERT turns them into int before MAX. For XXXX000041 and XXXX000107 the result
            ' is 107. MAX yields NULL when no code matches, and a non-digit in that range makes
            ' CONVERT fail when the command runs.
            sql.Append("SELECT max( convert( int,substring(expediente_codigo_archivo," & 5 & "," & 6 & " ))) ")
            sql.Append("FROM expedientes ")
            ' The LIKE pattern comes from FromStringWithWildcards with WildCard.After passed in
            ' both wildcard positions, so which codes count as matches is decided by that helper.
            sql.Append("WHERE expediente_codigo_archivo LIKE " & Database("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sCodDelConYY, QueryLiteral.WildCard.After) & " ")

            dbCmd = Database("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            'si ha entrado en el catch tenemos que cerrar la conexion y subir la excepcion para pasar al ROLLBACK
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function

#End Region

End Module
