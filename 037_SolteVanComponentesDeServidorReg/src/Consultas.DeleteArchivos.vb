' Builds, without running them, the SQL commands on the "DBCentral" database that a caller uses
' for several jobs: finding the file paths of an expediente or of one of its documents; deleting
' file rows with their history and signature rows; keeping the per-expediente technical data and
' document sequence counter; and reading fee totals and surface groupings. Each function builds
' SQL text in a StringBuilder and passes it to NewCommand. Values go in either through the
' database's QueryLiteral helpers or by being appended directly. The returned IDbCommand is not
' executed here, so executing, combining and disposing the commands is left to the caller. Every
' function has the same failure path: the exception is written to the log file and a
' LogSavedException is thrown in its place.
Imports System.Text
Imports Generic.Databases
Imports Generic.Log.Server.LogServer
Imports Generic.Log
Imports Generic.ServiceComponents

Partial Public Module Consultas

    ''' <summary>
    ''' Returns ruta, id_estructura and id_archivo for every file linked to one document of one
    ''' expediente. The parenthesised inner join first pairs each structure with its
    ''' Estructura_Documental_Archivos links, and the outer join then attaches the Archivos row. A
    ''' file linked to two matching structures therefore comes back twice.
    ''' </summary>
    Public Function dbCmdSelectRutaArchivos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bExcluirConsolidados As Boolean) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sSQL = New StringBuilder(500)
            sSQL.Append("Select ruta,Estructura_Documental.id_estructura,archivos.id_archivo ")
            sSQL.Append("FROM Archivos INNER JOIN ")
            sSQL.Append("(Estructura_Documental INNER JOIN Estructura_Documental_Archivos ")
            sSQL.Append("On Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura)")
            sSQL.Append("On Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo ")
            sSQL.Append("WHERE ( (estructura_documental.id_expediente = ")
            ' The Integer is widened to Double to call FromNumber. The literal is produced by the
            ' QueryLiteral helper of the same database that will run the command, so its
            ' formatting matches that database.
            sSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdExpediente)))
            sSQL.Append(") And (estructura_documental.id_documento = ")
            sSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdDocumento)))
            sSQL.Append(") )")
            ' The Importada_Version_Procedencia filter is added only when the ActivarTraza setting
            ' converts to exactly 1 and bExcluirConsolidados is True. In every other case the flag
            ' is ignored and all matching files are returned. Setting text that CDbl cannot
            ' convert throws and goes through the catch below.
            If CDbl(Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza")) = 1 Then
                If bExcluirConsolidados = True Then
                    ' In SQL a NULL Importada_Version_Procedencia does not satisfy "<> 1", so
                    ' structures with no value are kept with an explicit Is null test, as in
                    ' the whole-expediente overload.
                    sSQL.Append(" And (estructura_documental.Importada_Version_Procedencia <> 1 Or estructura_documental.Importada_Version_Procedencia Is null) ")
                End If
            End If
            ' The command is created as the last step of the Try, so any earlier failure leaves
            ' dbCmd as Nothing and the Dispose in the catch is skipped.
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            ' On failure any partly built command is released and the original exception is
            ' written to the log file. A LogSavedException is thrown instead, so the caller does
            ' not receive the original exception object.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' This runs on both the success path and the failure path; it only drops the reference
            ' to the builder, and the text has already been copied into the command.
            sSQL = Nothing
        End Try

        ' The caller receives an unexecuted command and is responsible for running and disposing
        ' it.
        Return dbCmd
    End Function


    ''' <summary>
    ''' Returns one row for each Archivos row whose Ruta equals sRuta, and no rows when no file has
    ''' that path. FromString turns the path into a quoted literal, so the path is not concatenated
    ''' raw.
    ''' </summary>
    Public Function dbCmdSelectEstadoVerificadoArchivo(ByVal sRuta As String) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sSQL = New StringBuilder(500)
            sSQL.Append("Select Id_Estatus_Verificado ")
            sSQL.Append("FROM Archivos ")
            sSQL.Append("WHERE Ruta = ")
            sSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sRuta))
            sSQL.Append(" ")
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Selects the same column as the path overload, chosen by id_archivo instead; overload
    ''' resolution picks this version for an Integer argument.
    ''' </summary>
    Public Function dbCmdSelectEstadoVerificadoArchivo(ByVal iIdArchivo As Integer) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sSQL = New StringBuilder(500)
            sSQL.Append("Select Id_Estatus_Verificado ")
            sSQL.Append("FROM Archivos ")
            sSQL.Append("WHERE id_archivo=")
            sSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdArchivo)))
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Same joins as the document overload, but it returns only ruta and filters by expediente
    ''' alone, so it covers every document of the expediente.
    ''' </summary>
    Public Function dbCmdSelectRutaArchivos(ByVal iIdExpediente As Integer, ByVal bExcluirConsolidados As Boolean) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sSQL = New StringBuilder(500)
            sSQL.Append("Select ruta ")
            sSQL.Append("FROM Archivos INNER JOIN ")
            sSQL.Append("(Estructura_Documental INNER JOIN Estructura_Documental_Archivos ")
            sSQL.Append("On Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura)")
            sSQL.Append("On Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo ")
            sSQL.Append("WHERE ( (estructura_documental.id_expediente = ")
            sSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdExpediente)))
            sSQL.Append(") )")
            If CDbl(Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza")) = 1 Then
                If bExcluirConsolidados = True Then
                    ' The clause is appended after the closing parenthesis of the expediente
                    ' condition, so it is ANDed with the whole WHERE. NULL values are kept through
                    ' the explicit Is null test.
                    sSQL.Append(" And  (Estructura_Documental.Importada_Version_Procedencia<>1 Or Estructura_Documental.Importada_Version_Procedencia Is null)")
                End If
            End If
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function


    'delete archivos

    Public Function dbCmdDeleteArchivos(ByVal dTableIdArchivos As DataTable) As IDbCommand
        ' Builds a single DELETE whose IN list holds every id in the table, so all of the given
        ' files are removed by one statement.
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Dim i As Integer
        Try
            sSQL = New StringBuilder(500)
            sSQL.Append("DELETE FROM Archivos ")
            sSQL.Append("WHERE id_archivo In (")
            ' Example: rows whose first column holds 7, 9 and 12 produce "WHERE id_archivo In
            ' (7,9,12)".
            For i = 0 To dTableIdArchivos.Rows.Count - 1
                ' Only the first column of each row is read. Its value is appended through its own
                ' ToString and does not pass through QueryLiteral.
                sSQL.Append(dTableIdArchivos.Rows(i).Item(0))
                ' A comma is added after every id except the last, so the list never ends with a
                ' separator.
                If i < dTableIdArchivos.Rows.Count - 1 Then
                    sSQL.Append(",")
                End If
            Next
            ' With zero rows the loop body never runs and the parentheses stay empty.
            sSQL.Append(")")
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If (Not (dbCmd Is Nothing)) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd

    End Function

    'delete archivos historicos aperturas

    Public Function dbCmdDeleteArchivosHistAperturas(ByVal dTableIdArchivos As DataTable) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Dim i As Integer
        Try
            sSQL = New StringBuilder(500)
            ' Uses the same id-list construction as dbCmdDeleteArchivos, applied to the
            ' opening-history rows keyed by id_archivo.
            sSQL.Append("DELETE FROM Archivos_Historico_Aperturas ")
            sSQL.Append("WHERE id_archivo In (")
            For i = 0 To dTableIdArchivos.Rows.Count - 1
                sSQL.Append(dTableIdArchivos.Rows(i).Item(0))
                If i < dTableIdArchivos.Rows.Count - 1 Then
                    sSQL.Append(",")
                End If
            Next
            sSQL.Append(")")
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If (Not (dbCmd Is Nothing)) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd

    End Function

    'delete archivos historicos envios

    Public Function dbCmdDeleteArchivosHistEnvios(ByVal dTableIdArchivos As DataTable) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Dim i As Integer

        Try

            sSQL = New StringBuilder(500)
            ' Uses the same id-list construction again, here for the sending-history rows keyed by
            ' id_archivo.
            sSQL.Append("DELETE FROM Archivos_Historico_Envios ")
            sSQL.Append("WHERE id_archivo In (")
            For i = 0 To dTableIdArchivos.Rows.Count - 1
                sSQL.Append(dTableIdArchivos.Rows(i).Item(0))
                If i < dTableIdArchivos.Rows.Count - 1 Then
                    sSQL.Append(",")
                End If
            Next
            sSQL.Append(")")
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If (Not (dbCmd Is Nothing)) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd

    End Function

    'Elementos_firmados

    Public Function dbCmdDeleteElementosFirmados(ByVal dTableIdArchivos As DataTable) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Dim i As Integer

        Try
            sSQL = New StringBuilder(500)
            sSQL.Append("DELETE FROM Elementos_Firmados ")
            ' The rows to delete are found through Archivos.id_elemento_firmado. This command must
            ' therefore run while the Archivos rows for these ids still exist; after
            ' dbCmdDeleteArchivos has run, the subquery returns nothing and no rows are removed.
            sSQL.Append("WHERE id_elemento_firmado In ")
            sSQL.Append("(Select id_elemento_firmado ")
            sSQL.Append("FROM archivos ")
            sSQL.Append("WHERE id_archivo In (")
            ' The inner IN list is built the same way as in the other deletes; the trailing ") )"
            ' closes both that list and the subquery.
            For i = 0 To dTableIdArchivos.Rows.Count - 1
                sSQL.Append(dTableIdArchivos.Rows(i).Item(0))
                If i < dTableIdArchivos.Rows.Count - 1 Then
                    sSQL.Append(",")
                End If
            Next
            sSQL.Append(") )")
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If (Not (dbCmd Is Nothing)) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    'instancia_firmas

    Public Function dbCmdDeleteInstanciasFirmas(ByVal dTableIdArchivos As DataTable) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Dim i As Integer

        Try
            ' 253 is only the starting capacity. The StringBuilder grows as needed when a long id
            ' list exceeds it.
            sSQL = New StringBuilder(253)
            sSQL.Append("DELETE FROM Instancias_Firmas ")
            ' This delete also resolves signed elements through the Archivos table, so it has the
            ' same requirement to run before the Archivos rows are deleted.
            sSQL.Append("WHERE id_elemento_firmado In ")
            sSQL.Append("(Select id_elemento_firmado ")
            sSQL.Append("FROM archivos ")
            sSQL.Append("WHERE id_archivo In (")
            For i = 0 To dTableIdArchivos.Rows.Count - 1
                sSQL.Append(dTableIdArchivos.Rows(i).Item(0))
                If i < dTableIdArchivos.Rows.Count - 1 Then
                    sSQL.Append(",")
                End If
            Next
            sSQL.Append(") )")
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If (Not (dbCmd Is Nothing)) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    'Nuevas_Instancias_firmas

    Public Function dbCmdDeleteInstanciasFirmasNuevas(ByVal dTableIdArchivos As DataTable) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Dim i As Integer

        Try
            sSQL = New StringBuilder(253)
            ' Uses the same subquery through Archivos.id_elemento_firmado as the two deletes
            ' above, so the same order of execution applies.
            sSQL.Append("DELETE FROM Instancias_Nuevas_Firmas ")
            sSQL.Append("WHERE id_elemento_firmado In ")
            sSQL.Append("(Select id_elemento_firmado ")
            sSQL.Append("FROM archivos ")
            sSQL.Append("WHERE id_archivo In (")
            For i = 0 To dTableIdArchivos.Rows.Count - 1
                sSQL.Append(dTableIdArchivos.Rows(i).Item(0))
                If i < dTableIdArchivos.Rows.Count - 1 Then
                    sSQL.Append(",")
                End If
            Next
            sSQL.Append(") )")
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If (Not (dbCmd Is Nothing)) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' The ids arrive as strings and are converted with CDbl. For example, "42" becomes 42, while
    ''' non-numeric text throws, is logged and ends in LogSavedException.
    ''' </summary>
    Public Function dbCmdDeleteDocumentosSupBaremar(ByVal iIdExpediente As String, ByVal iIdDocumento As String) As IDbCommand

        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sSQL = New StringBuilder(253)

            ' Removes every Documentos_Superficies_Baremar row for that expediente and document
            ' pair, not just a single row.
            sSQL.Append("DELETE FROM Documentos_Superficies_Baremar ")
            sSQL.Append("WHERE id_expediente = ")
            sSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdExpediente)))
            sSQL.Append(" And id_documento = ")
            sSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdDocumento)))
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If (Not (dbCmd Is Nothing)) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function


    Public Function dbCmdDeleteExpedienteDatosTecnicos(ByVal IdExpediente As String) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sSQL = New StringBuilder(122)
            ' The FROM keyword is omitted, as the target database's DELETE syntax allows.
            sSQL.Append("DELETE calc_expedientes_datos ")
            sSQL.Append("WHERE id_expediente = ")
            ' Val is used here instead of CDbl. It reads leading digits and stops at the first
            ' invalid character, so "12abc" gives 12 and "abc" gives 0 rather than throwing.
            sSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(Val(IdExpediente)))
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If (Not (dbCmd Is Nothing)) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Overwrites the technical figures and audit fields of every calc_expedientes_datos row for
    ''' the expediente.
    ''' </summary>
    Public Function dbCmdUpdateExpedienteDatosTecnicos(ByVal idExpediente As Integer, ByVal dPmb As Generic.ServiceComponents.Number, ByVal dPem As Generic.ServiceComponents.Number, ByVal iNumeroViviendas As Generic.ServiceComponents.Number, ByVal dSuperficie As Generic.ServiceComponents.Number, ByVal sUsuario As String) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sSQL = New StringBuilder(253)
            sSQL.Append("UPDATE calc_expedientes_datos")
            ' The Number values go straight to FromNumber, and the database helper decides how
            ' each one, including an empty value, is written as a literal.
            sSQL.Append(" Set pmb = " & Database.Item("DBCentral").QueryLiteral.FromNumber(dPmb) & ",")
            sSQL.Append(" pem= " & Database.Item("DBCentral").QueryLiteral.FromNumber(dPem) & ",")
            sSQL.Append(" numero_viviendas= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroViviendas) & ",")
            sSQL.Append(" superficie= " & Database.Item("DBCentral").QueryLiteral.FromNumber(dSuperficie) & ",")
            ' Now is read when the command is built, not when it is executed, and it comes from
            ' the clock of the machine running this code.
            sSQL.Append(" ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & ",")
            sSQL.Append("ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sSQL.Append("WHERE id_expediente=")
            sSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(idExpediente)))
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If (Not (dbCmd Is Nothing)) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Inserts one calc_expedientes_datos row with the same fields and audit values as the update.
    ''' No existence check is made here; dbCmdExistenExpedienteDatosTecnicos builds the lookup for
    ''' that.
    ''' </summary>
    Public Function dbCmdInsertExpedienteDatosTecnicos(ByVal idExpediente As Integer, ByVal dPmb As Generic.ServiceComponents.Number, ByVal dPem As Generic.ServiceComponents.Number, ByVal iNumeroViviendas As Generic.ServiceComponents.Number, ByVal dSuperficie As Generic.ServiceComponents.Number, ByVal sUsuario As String) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sSQL = New StringBuilder(423)
            sSQL.Append("INSERT INTO calc_expedientes_Datos ( id_expediente, pmb, pem, numero_viviendas, superficie")
            sSQL.Append(", ultima_modificacion_fecha , ultima_modificacion_usuario ")
            ' The VALUES list must follow the column order declared just above: id, pmb, pem,
            ' numero_viviendas, superficie, date, user.
            sSQL.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(idExpediente)) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(dPmb) & " ")
            sSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(dPem) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroViviendas) & " ")
            sSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(dSuperficie) & " , " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sSQL.Append(") ")
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If (Not (dbCmd Is Nothing)) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns one row for each existing calc_expedientes_datos record of the expediente; an empty
    ''' result means the expediente has no technical data row yet.
    ''' </summary>
    Public Function dbCmdExistenExpedienteDatosTecnicos(ByVal IdExpediente As String) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sSQL = New StringBuilder(154)
            sSQL.Append("Select id_expediente ")
            sSQL.Append("FROM calc_expedientes_datos ")
            sSQL.Append("WHERE id_expediente = ")
            ' The id comes in as a String, so text that CDbl cannot convert fails here and goes
            ' through the logged catch path.
            sSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdExpediente)))
            sSQL.Append(" ")
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If (Not (dbCmd Is Nothing)) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    Public Function dbCmdSelectExpedienteHonorarios(ByVal idExpediente As Integer) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sSQL = New StringBuilder(274)

            ' The sums have no GROUP BY, so the query always yields exactly one row. When the
            ' expediente has no honorarios rows, all three columns are NULL rather than zero.
            sSQL.Append("Select sum(Honorarios_Referencia) As Honorarios_Referencia, sum(Honorarios_Finales) As Honorarios_Finales, sum(Honorarios_reales) As Honorarios_Reales ")
            sSQL.Append(" FROM honorarios")
            sSQL.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(idExpediente)))
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If (Not (dbCmd Is Nothing)) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    Public Function dbCmdSelectExpedientesSuperficiesAgrupaciones(ByVal idExpediente As Integer) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sSQL = New StringBuilder(274)

            sSQL.Append("Select a.id_agrupacion, Descripcion ")
            ' The comma join with its condition in the WHERE clause acts as an inner join, so
            ' surfaces with no matching agrupacion are dropped. The result has one row per
            ' Expedientes_Superficies row of the expediente.
            sSQL.Append(" FROM Superficies_Agrupaciones a, Expedientes_Superficies s")
            sSQL.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(idExpediente)))
            sSQL.Append(" And a.id_agrupacion = s.id_agrupacion ")
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If (Not (dbCmd Is Nothing)) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    Public Function dbCmdInsertSuperficiesAgrupaciones(ByVal idExpediente As Integer, ByVal iIdAgrupacion As Integer, ByVal sUsuario As String) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sSQL = New StringBuilder(274)

            sSQL.Append("INSERT id_agrupacion, Descripcion ")
            sSQL.Append(" FROM Superficies_Agrupaciones a, Expedientes_Superficies s")
            sSQL.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(idExpediente)))
            sSQL.Append(" And a.id_agrupacion = s.id_agrupacion ")
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If (Not (dbCmd Is Nothing)) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Creates the sequence row for an expediente, starting Cuenta_Actual at iSeqId, and records
    ''' the log text, the user and the current time.
    ''' </summary>
    Friend Function dbCmdInsertSequenceDocumentoEnExpediente(ByVal iIdExpediente As Integer, ByVal iSeqId As Integer, ByVal sLog As String, ByVal sUsuario As String) As IDbCommand

        Dim dbCmdGetOrderDocuments As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(378)
            sSQL.Append("INSERT INTO Secuencias_Documentos (id_expediente, Cuenta_Actual,Log,ultima_modificacion_usuario, ultima_modificacion_fecha ) ")
            ' The two integers are appended with ToString rather than through QueryLiteral.
            ' Integer ToString produces only digits, with a leading minus sign for negative
            ' values.
            sSQL.Append("VALUES ( " & iIdExpediente.ToString & ", " & iSeqId.ToString)
            sSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sLog))
            sSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sSQL.Append(" ) ")

            dbCmdGetOrderDocuments = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            ' The single-line If disposes the command only when one exists; the reference is then
            ' cleared either way before the error is logged.
            If Not dbCmdGetOrderDocuments Is Nothing Then dbCmdGetOrderDocuments.Dispose()
            dbCmdGetOrderDocuments = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmdGetOrderDocuments

    End Function

    ''' <summary>
    ''' Reads the stored counter for the expediente. No rows means no sequence row has been inserted
    ''' yet for it.
    ''' </summary>
    Friend Function dbCmdSelectCurrentSequenceDocumentoEnExpediente(ByVal iIdExpediente As Integer) As IDbCommand

        Dim dbCmdGetOrderDocuments As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(317)
            sSQL.Append(" SELECT Cuenta_Actual ")
            sSQL.Append(" FROM Secuencias_Documentos")
            ' The expediente id is the only filter, so every Secuencias_Documentos row for that id
            ' is returned.
            sSQL.Append(" WHERE Id_Expediente =" & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdExpediente)) & " ")
            dbCmdGetOrderDocuments = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If Not dbCmdGetOrderDocuments Is Nothing Then dbCmdGetOrderDocuments.Dispose()
            dbCmdGetOrderDocuments = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmdGetOrderDocuments

    End Function

    ''' <summary>
    ''' Stores iNewValue exactly as given. The statement does not add to the existing Cuenta_Actual,
    ''' so the caller must compute the next value, for example by reading 5 and passing 6.
    ''' </summary>
    Friend Function dbCmdUpdateSequenceDocumentoEnExpediente(ByVal iIdExpediente As Integer, ByVal iNewValue As Integer, ByVal sLog As String, ByVal sUsuario As String) As IDbCommand

        Dim dbCmdGetOrderDocuments As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(383)
            sSQL.Append("UPDATE Secuencias_Documentos ")
            sSQL.Append(" SET Cuenta_Actual ")
            sSQL.Append(" = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iNewValue)) & " ")
            sSQL.Append(", log = " & Database.Item("DBCentral").QueryLiteral.FromString(sLog) & " ")
            sSQL.Append(", ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            ' As with the other audit columns, the time stamp is taken when the command is built,
            ' not when it is executed.
            sSQL.Append(", ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sSQL.Append(" WHERE Id_Expediente =" & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdExpediente)) & " ")
            dbCmdGetOrderDocuments = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If Not dbCmdGetOrderDocuments Is Nothing Then dbCmdGetOrderDocuments.Dispose()
            dbCmdGetOrderDocuments = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmdGetOrderDocuments

    End Function

End Module
