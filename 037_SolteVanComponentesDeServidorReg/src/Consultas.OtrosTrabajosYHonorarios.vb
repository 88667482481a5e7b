' Builds, without running them, the SQL commands that read, insert, update and delete a document's
' surface rows, building-phase rows, other-work and parameter rows in the baremacion tables, and
' fee rows in honorarios, all against the database registered as DBCentral. Each function
' assembles the statement text in a StringBuilder, converts the passed values to SQL literals
' through that database's QueryLiteral helper, and hands the text to NewCommand. The resulting
' command goes back to the caller, who runs it. Any exception while building is written to the log
' file and rethrown as LogSavedException, so callers see that type rather than the original one.
' Most builders key on the same expediente and documento pair, so the delete, insert and update
' commands for one document line up with each other.
Imports System
Imports System.Data
Imports System.Text
Imports Generic
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Resources
Imports System.Reflection
Imports System.Web.HttpContext
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.GestionEconomica.InformesFacturacion
Imports SolteVan.ComponentesDeServidor.Busquedas.Huellas
Imports Generic.WorkFlow.Network
Imports Generic.WorkFlow.Tramites


Partial Public Module Consultas

#Region "Partial 30 - Metodos Consultas y funciones"

    ''' <summary>
    ''' Builds one INSERT into expedientes_superficies with thirteen fixed columns, plus the audit
    ''' columns when Audit reports them. The command is returned without being executed. Note that
    ''' iIdDocumento is written to the doc_ord column, not to a column named id_documento.
    ''' </summary>
    Public Function dbCmdInsertSuperficieExpediente(iIdSuperficie As Integer _
                                        , iIdExpediente As Integer _
                                        , iIdDocumento As Number _
                                        , Planta As String _
                                        , iIdTipoPlanta As Integer _
                                        , iIdCoeficienteUsoCt as Integer _
                                        , Ct as Number _
                                        , iIdCoeficienteUsoCu As Integer _
                                        , Cu as Number _
                                        , NumeroPlantas As Integer _
                                        , Superficie As Number _
                                        , iIdHistorico As Integer _
                                        , iIdTipoSuperficie As Integer _
                                        , oAuditValues() as Object) As IDbCommand

        ' Declared outside the Try so that the Finally block can still reach it after a failure.
        Dim sSqlCmd As StringBuilder
        Try
            ' Both audit strings start empty, so when the table has no audit columns the statement
            ' keeps exactly thirteen columns and thirteen values.
            Dim sSqlAuditColumns As String = ""
            Dim sSqlAuditValues As String = ""
            ' The column list and the value list both come from Audit in the same call sequence.
            ' They must stay paired: a column added here without its value would make the INSERT
            ' column and value counts differ.
            If (Audit.IsAuditColumnsPresent (  ) ) Then
                sSqlAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns (  )
                ' The caller's oAuditValues are rendered by Audit, not by QueryLiteral, so their
                ' order must match the order of the columns that
                ' GetSqlInsertIntoStringForAuditColumns emits.
                sSqlAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns (oAuditValues )
            End If

            ' The 935 is only the starting capacity. StringBuilder grows past it, so a longer
            ' audit suffix does not truncate the statement.
            sSqlCmd = New StringBuilder ( 935 )
            sSqlCmd.Append ( "INSERT INTO expedientes_superficies ( id_superficie , id_expediente " )
            sSqlCmd.Append ( ", doc_ord , planta , id_tipo_planta , id_coeficiente_uso_ct , " )
            ' The audit column string is concatenated straight after id_tipo_superficie and before
            ' the closing parenthesis. Its counterpart sSqlAuditValues is placed in the same
            ' position in the VALUES list.
            sSqlCmd.Append ( "ct , id_coeficiente_uso_cu , cu , numero_plantas , superficie, id_historico, id_tipo_superficie  "& sSqlAuditColumns &") " )
            sSqlCmd.Append ( "VALUES ( " )
            ' The order of the values below must match the column list above one for one:
            ' superficie, expediente, documento (into doc_ord), planta, and so on through
            ' id_tipo_superficie.
            sSqlCmd.Append (  Database("DBCentral").QueryLiteral.FromNumber ( iIdSuperficie ) )
            sSqlCmd.Append ( " , " )
            sSqlCmd.Append (  Database("DBCentral").QueryLiteral.FromNumber ( iIdExpediente ) )
            sSqlCmd.Append ( " , " )
            sSqlCmd.Append (  Database("DBCentral").QueryLiteral.FromNumber ( iIdDocumento ) )
            sSqlCmd.Append ( " , " )
            ' Planta arrives as text but is stored as a number. CDbl parses it with the current
            ' culture, so "3" becomes 3. A non-numeric value such as "PB" throws
            ' InvalidCastException, which is logged below and surfaces as LogSavedException.
            sSqlCmd.Append (Database("DBCentral").QueryLiteral.FromNumber(CDbl(Planta)))
            sSqlCmd.Append (" ")
            sSqlCmd.Append ( ", " )
            sSqlCmd.Append (  Database("DBCentral").QueryLiteral.FromNumber ( iIdTipoPlanta ) )
            sSqlCmd.Append ( " , " )
            sSqlCmd.Append (  Database("DBCentral").QueryLiteral.FromNumber ( iIdCoeficienteUsoCt ) )
            sSqlCmd.Append ( " , " )
            sSqlCmd.Append (  Database("DBCentral").QueryLiteral.FromNumber ( Ct ) )
            sSqlCmd.Append ( " , " )
            sSqlCmd.Append (  Database("DBCentral").QueryLiteral.FromNumber ( iIdCoeficienteUsoCu ) )
            sSqlCmd.Append (" ")
            sSqlCmd.Append ( ", " )
            sSqlCmd.Append (  Database("DBCentral").QueryLiteral.FromNumber ( Cu ) )
            sSqlCmd.Append ( " , " )
            sSqlCmd.Append (  Database("DBCentral").QueryLiteral.FromNumber ( NumeroPlantas ) )
            sSqlCmd.Append ( " , " )
            sSqlCmd.Append (  Database("DBCentral").QueryLiteral.FromNumber ( Superficie ) )
            sSqlCmd.Append ( " , " )
            sSqlCmd.Append (  Database("DBCentral").QueryLiteral.FromNumber ( iIdHistorico ) )
            sSqlCmd.Append ( " , " )
            sSqlCmd.Append(  Database("DBCentral").QueryLiteral.FromNumber ( iIdTipoSuperficie ) )
            ' Audit values close the VALUES list, mirroring where the audit columns were placed in
            ' the column list.
            sSqlCmd.Append ( " "& sSqlAuditValues )
            sSqlCmd.Append ( ") " )

            ' NewCommand only creates the command. Executing it, and disposing it afterwards, is
            ' up to the caller.
            Return Database("DBCentral").NewCommand ( sSqlCmd.ToString (  ) )

        Catch ex As Exception
            ' Before logging, disposes whatever command the function's return variable holds, so a
            ' failed call hands nothing back.
            If Not (dbCmdInsertSuperficieExpediente Is Nothing) Then
                dbCmdInsertSuperficieExpediente.Dispose
                dbCmdInsertSuperficieExpediente = Nothing
            End If
            ' The original exception is recorded here. The exception thrown next carries no inner
            ' exception, so the log file is where the details end up.
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Only drops the reference. The command returned in the Try keeps its own copy of the
            ' SQL text.
            sSqlCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds one INSERT into documentos_fases_edificacion with six fixed columns (expediente,
    ''' documento, fase, Instalacion, porcentaje, Grupo), plus any audit columns. It follows the
    ''' same audit pairing as the surface insert above.
    ''' </summary>
    Public Function dbCmdInsertFaseDeDocumento(iIdExpediente As Integer _
                                        , iIdDocumento as integer _
                                        , iIdFase as string _
                                        , bInstalacion as boolean _
                                        , dPorcentaje As Number _
                                        , iGrupo As Integer _
                                        , oAuditValues() as Object) As IDbCommand

        Dim sSqlCmd As StringBuilder
        Try
            Dim sSqlAuditColumns As String = ""
            Dim sSqlAuditValues As String = ""
            If (Audit.IsAuditColumnsPresent (  ) ) Then
                sSqlAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns (  )
                sSqlAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns (oAuditValues )
            End If

            sSqlCmd = New StringBuilder ( 935 )
            sSqlCmd.Append ( "INSERT INTO documentos_fases_edificacion (id_expediente " )
            sSqlCmd.Append ( ", id_documento , id_fase , Instalacion , porcentaje , " )
            ' The audit column list follows Grupo, and the audit values are appended after iGrupo
            ' below, keeping both lists in the same order.
            sSqlCmd.Append ( "Grupo "& sSqlAuditColumns &") " )
            sSqlCmd.Append ( "VALUES ( " )
            sSqlCmd.Append (  Database("DBCentral").QueryLiteral.FromNumber ( iIdExpediente ) )
            sSqlCmd.Append ( " , " )
            sSqlCmd.Append (  Database("DBCentral").QueryLiteral.FromNumber ( iIdDocumento ) )
            sSqlCmd.Append ( " , " )
            ' iIdFase is passed as a string and parsed with CDbl. For example "2" is written as
            ' the numeric literal 2, while a non-numeric phase code throws and is logged.
            sSqlCmd.Append (Database("DBCentral").QueryLiteral.FromNumber(CDbl(iIdFase)))
            sSqlCmd.Append ( " , " )
            ' The flag is rendered by FromBoolean, so how true and false appear in the SQL depends
            ' on that helper for DBCentral.
            sSqlCmd.Append (Database("DBCentral").QueryLiteral.FromBoolean(bInstalacion))
            sSqlCmd.Append (" ")
            sSqlCmd.Append ( ", " )
            sSqlCmd.Append (Database("DBCentral").QueryLiteral.FromNumber(dPorcentaje))
            sSqlCmd.Append ( " , " )
            sSqlCmd.Append(Database("DBCentral").QueryLiteral.FromNumber(iGrupo))
            sSqlCmd.Append ( "  " )
            sSqlCmd.Append ( " "& sSqlAuditValues )
            sSqlCmd.Append ( ") " )

            Return Database("DBCentral").NewCommand ( sSqlCmd.ToString (  ) )

        Catch ex As Exception
            If Not (dbCmdInsertFaseDeDocumento Is Nothing) Then
                dbCmdInsertFaseDeDocumento.Dispose
                dbCmdInsertFaseDeDocumento = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlCmd = Nothing
        End Try
    End Function

	''' <summary>
	''' Counts the documents of one expediente that have the given title type and enviocompleto = 0.
	''' The command returns a single row holding that count, and a count of 0 means the expediente
	''' has no such document.
	''' </summary>
	Public Function dbCmdSelectDocumentosEnvioAbiertoIgualTituloEnExpediente(ByVal IdExpediente As Integer, ByVal iIdTipoDocumentoTitulo As String) As IDbCommand
        Dim sbSqlQuery As StringBuilder
        Try
            sbSqlQuery = New StringBuilder(183)
            sbSqlQuery.Append("Select count(id_Documento) ")
            sbSqlQuery.Append("FROM Documentos ")
            ' The literals are concatenated directly onto the fixed text, so the spacing between
            ' this condition and the next "And" comes from what FromNumber returns.
            sbSqlQuery.Append("WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            ' The title type comes in as a string and is converted with CDbl. A value such as "5"
            ' becomes the number 5, and text that is not a number raises an exception that is
            ' logged.
            sbSqlQuery.Append("And id_tipo_documento_titulo = " & Database("DBCentral").QueryLiteral.FromNumber(CDbl(iIdTipoDocumentoTitulo)))
            ' Only rows whose enviocompleto is 0 are counted.
            sbSqlQuery.Append("And enviocompleto = 0 ")

            ' Here the result goes to the function name rather than through Return. This is what
            ' the Catch block checks before disposing.
            dbCmdSelectDocumentosEnvioAbiertoIgualTituloEnExpediente = Database("DBCentral").NewCommand(sbSqlQuery.ToString)

        Catch ex As Exception
            If Not (dbCmdSelectDocumentosEnvioAbiertoIgualTituloEnExpediente Is Nothing) Then dbCmdSelectDocumentosEnvioAbiertoIgualTituloEnExpediente.Dispose() : dbCmdSelectDocumentosEnvioAbiertoIgualTituloEnExpediente = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSqlQuery = Nothing
        End Try
    End Function


	''' <summary>
	''' Counts the documents in an expediente whose title type is in a list of codes. Unlike the
	''' function above, it does not filter on enviocompleto, so every matching document is counted.
	''' </summary>
	Public Function dbCmdSelectDocumentosConIdTitulosEnExpediente(ByVal IdExpediente As Integer, ByVal siIdTipoDocumentoTitulo As String) As IDbCommand
        Dim sbSqlQuery As StringBuilder
        Try
            sbSqlQuery = New StringBuilder(183)
            sbSqlQuery.Append("Select count(id_Documento) ")
            sbSqlQuery.Append("FROM Documentos ")
            sbSqlQuery.Append("WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            Dim sbTitulos As New StringBuilder()
            ' The codes arrive as one string joined by the three-character separator ',' (quote,
            ' comma, quote). For example, 7','9 splits into 7 and 9. A Nothing argument is
            ' replaced first, so the split still yields one element and the IN list is never
            ' empty.
            For Each sIdTitulo As String In If(siIdTipoDocumentoTitulo, "").Split(New String() {"','"}, StringSplitOptions.None)
                If sbTitulos.Length > 0 Then sbTitulos.Append(",")
                ' Each code is quoted as a string literal, not a number. With the example above
                ' the list becomes FromString("7"),FromString("9"), joined by commas. The comma is
                ' added only before the second and later items.
                sbTitulos.Append(Database("DBCentral").QueryLiteral.FromString(sIdTitulo))
            Next
            ' The separators the caller embedded have been dropped by the split, and each item is
            ' re-quoted by FromString instead.
            sbSqlQuery.Append("And id_tipo_documento_titulo In  " & "(" & sbTitulos.ToString() & ")")

            dbCmdSelectDocumentosConIdTitulosEnExpediente = Database("DBCentral").NewCommand(sbSqlQuery.ToString)

        Catch ex As Exception
            If Not (dbCmdSelectDocumentosConIdTitulosEnExpediente Is Nothing) Then dbCmdSelectDocumentosConIdTitulosEnExpediente.Dispose() : dbCmdSelectDocumentosConIdTitulosEnExpediente = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSqlQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Selects the other-work rows (expediente, documento, trabajo) stored in
    ''' baremacion_otrostrabajos for one document. The result may hold zero, one or several rows.
    ''' </summary>
    Public Function dbCmdSelectDocumentoOtrosTrabajos(idExpediente As Integer, IdDocumento As Integer) As IDbCommand
        Dim sbSqlQuery As StringBuilder
        Try
            sbSqlQuery = New StringBuilder(274)
            sbSqlQuery.Append("SELECT id_expediente , id_documento , id_trabajo ")
            sbSqlQuery.Append("FROM baremacion_otrostrabajos ")
            sbSqlQuery.Append("WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sbSqlQuery.Append("AND id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))

            Return Database("DBCentral").NewCommand(sbSqlQuery.ToString)

        Catch ex As Exception
            If Not (dbCmdSelectDocumentoOtrosTrabajos Is Nothing) Then dbCmdSelectDocumentoOtrosTrabajos.Dispose() : dbCmdSelectDocumentoOtrosTrabajos = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSqlQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Selects every parameter and its value stored in baremacion_parametros for one document.
    ''' </summary>
    Public Function dbCmdSelectDocumentoOtrosTrabajosParametros(idExpediente As Integer, IdDocumento As Integer) As IDbCommand
        Dim sbSqlQuery As StringBuilder
        Try
            sbSqlQuery = New StringBuilder(274)
            sbSqlQuery.Append("SELECT id_expediente , id_documento , id_Parametro, Valor ")
            sbSqlQuery.Append(" FROM baremacion_parametros ")
            sbSqlQuery.Append(" WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sbSqlQuery.Append(" AND id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            ' Sorting by id_parametro gives the reader the parameters in a fixed order, whatever
            ' order they were inserted in.
            sbSqlQuery.Append(" ORDER by id_parametro")

            Return Database("DBCentral").NewCommand(sbSqlQuery.ToString)

        Catch ex As Exception
            If Not (dbCmdSelectDocumentoOtrosTrabajosParametros Is Nothing) Then dbCmdSelectDocumentoOtrosTrabajosParametros.Dispose() : dbCmdSelectDocumentoOtrosTrabajosParametros = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSqlQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes all other-work rows of one document, not just one trabajo, because only expediente
    ''' and documento are in the WHERE clause.
    ''' </summary>
    Public Function dbCmdDeleteDocumentoOtrosTrabajos(IdExpediente As Integer, IdDocumento As Integer) As IDbCommand
        Dim sbSqlQuery As StringBuilder
        Try
            sbSqlQuery = New StringBuilder(220)
            sbSqlQuery.Append("DELETE  from baremacion_otrostrabajos ")
            sbSqlQuery.Append("WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sbSqlQuery.Append(" AND id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))

            Return Database("DBCentral").NewCommand(sbSqlQuery.ToString)

        Catch ex As Exception
            If Not (dbCmdDeleteDocumentoOtrosTrabajos Is Nothing) Then dbCmdDeleteDocumentoOtrosTrabajos.Dispose() : dbCmdDeleteDocumentoOtrosTrabajos = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSqlQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes all stored parameters of one document, matching on the same expediente and documento
    ''' pair that the parameter insert writes.
    ''' </summary>
    Public Function dbCmdDeleteDocumentoOtrosTrabajosParametros(IdExpediente As Integer, IdDocumento As Integer) As IDbCommand
        Dim sbSqlQuery As StringBuilder
        Try
            sbSqlQuery = New StringBuilder(217)
            sbSqlQuery.Append("DELETE  from baremacion_parametros ")
            sbSqlQuery.Append(" WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sbSqlQuery.Append(" AND id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))

            Return Database("DBCentral").NewCommand(sbSqlQuery.ToString)

        Catch ex As Exception
            If Not (dbCmdDeleteDocumentoOtrosTrabajosParametros Is Nothing) Then dbCmdDeleteDocumentoOtrosTrabajosParametros.Dispose() : dbCmdDeleteDocumentoOtrosTrabajosParametros = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSqlQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts a single parameter value for a document into baremacion_parametros, along with the
    ''' modification timestamp and user. There are six columns and six values, in the same order.
    ''' </summary>
    Public Function dbCmdInsertDocumentoOtrosTrabajosParametro(IdExpediente As Integer, IdDocumento As Integer, _
                                                    idParametro As Integer, _
                                                    dValor As Double, _
                                                     sUsuario As String) As IDbCommand
        Dim sbSqlQuery As StringBuilder
        Try
            sbSqlQuery = New StringBuilder(323)
            sbSqlQuery.Append("INSERT INTO baremacion_parametros ( id_expediente , id_documento , ")
            sbSqlQuery.Append("Id_Parametro , Valor, ultima_modificacion_fecha , ultima_modificacion_usuario) ")
            sbSqlQuery.Append(" VALUES ( " & Database("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromNumber(idParametro))
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromNumber(dValor))
            ' The timestamp is the server's local time when the command is built, not when it is
            ' executed, so a command held for a while records the earlier moment.
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromDateTime(Now))
            ' The user name goes through FromString, which handles its quoting as a string
            ' literal.
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

            Return Database("DBCentral").NewCommand(sbSqlQuery.ToString)

        Catch ex As Exception
            If Not (dbCmdInsertDocumentoOtrosTrabajosParametro Is Nothing) Then dbCmdInsertDocumentoOtrosTrabajosParametro.Dispose() : dbCmdInsertDocumentoOtrosTrabajosParametro = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSqlQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts one other-work row for a document, with the same timestamp and user stamping as the
    ''' parameter insert. There are five columns and five values.
    ''' </summary>
    Public Function dbCmdInsertDocumentoOtrosTrabajos(IdExpediente As Integer, IdDocumento As Integer, _
                                                    idTrabajo As Integer, _
                                                     sUsuario As String) As IDbCommand
        Dim sbSqlQuery As StringBuilder
        Try
            sbSqlQuery = New StringBuilder(323)
            sbSqlQuery.Append("INSERT INTO baremacion_OtrosTrabajos ( id_expediente , id_documento , ")
            sbSqlQuery.Append("Id_Trabajo , ultima_modificacion_fecha , ultima_modificacion_usuario) ")
            sbSqlQuery.Append(" VALUES ( " & Database("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromNumber(idTrabajo))
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromDateTime(Now))
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

            Return Database("DBCentral").NewCommand(sbSqlQuery.ToString)

        Catch ex As Exception
            If Not (dbCmdInsertDocumentoOtrosTrabajos Is Nothing) Then dbCmdInsertDocumentoOtrosTrabajos.Dispose() : dbCmdInsertDocumentoOtrosTrabajos = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSqlQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Changes the value of one parameter and restamps the modification date and user. The row is
    ''' matched on expediente, documento and parametro together, so at most the rows for that single
    ''' parameter are touched.
    ''' </summary>
    Public Function dbCmdUpdateDocumentoOtrosTrabajosParametro(idExpediente As Integer, IdDocumento As Integer, IdParametro As Integer, dValor As Double, sUsuario As String) As IDbCommand
        Dim sbSqlQuery As StringBuilder
        Try
            sbSqlQuery = New StringBuilder(280)
            ' The SET list is built with trailing commas after the first two assignments and none
            ' after the user. The WHERE clause starts with its own leading space.
            sbSqlQuery.Append("UPDATE baremacion_parametros SET valor = "  & Database("DBCentral").QueryLiteral.FromNumber(dValor) & ",")
            sbSqlQuery.Append(" ultima_modificacion_fecha=" & Database("DBCentral").QueryLiteral.FromDateTime(Now) & ",")
            sbSqlQuery.Append("ultima_modificacion_usuario=" & Database("DBCentral").QueryLiteral.FromString(sUsuario))
            sbSqlQuery.Append(" WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sbSqlQuery.Append(" AND id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            ' Without this third condition, the new value would overwrite every parameter of the
            ' document.
            sbSqlQuery.Append(" AND id_parametro = " & Database("DBCentral").QueryLiteral.FromNumber(IdParametro))

            Return Database("DBCentral").NewCommand(sbSqlQuery.ToString)

        Catch ex As Exception
            If Not (dbCmdUpdateDocumentoOtrosTrabajosParametro Is Nothing) Then dbCmdUpdateDocumentoOtrosTrabajosParametro.Dispose() : dbCmdUpdateDocumentoOtrosTrabajosParametro = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSqlQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets id_trabajo and restamps every baremacion_otrostrabajos row of the document. Because
    ''' only expediente and documento are matched, a document with several rows ends up with the
    ''' same trabajo on all of them.
    ''' </summary>
    Public Function dbCmdUpdateDocumentoOtrosTrabajos(idExpediente As Integer, IdDocumento As Integer, IdTrabajo As Integer, sUsuario As String) As IDbCommand
        Dim sbSqlQuery As StringBuilder
        Try
            sbSqlQuery = New StringBuilder(248)
            ' IdTrabajo is the new value being written, not a filter. The WHERE clause below does
            ' not mention it.
            sbSqlQuery.Append("UPDATE baremacion_otrostrabajos SET id_trabajo = " & Database("DBCentral").QueryLiteral.FromNumber(IdTrabajo) & ",")
            sbSqlQuery.Append(" ultima_modificacion_fecha=" & Database("DBCentral").QueryLiteral.FromDateTime(Now) & ",")
            sbSqlQuery.Append("ultima_modificacion_usuario=" & Database("DBCentral").QueryLiteral.FromString(sUsuario))
            sbSqlQuery.Append(" WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sbSqlQuery.Append(" AND id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))

            Return Database("DBCentral").NewCommand(sbSqlQuery.ToString)

        Catch ex As Exception
            If Not (dbCmdUpdateDocumentoOtrosTrabajos Is Nothing) Then dbCmdUpdateDocumentoOtrosTrabajos.Dispose() : dbCmdUpdateDocumentoOtrosTrabajos = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSqlQuery = Nothing
        End Try
    End Function

	''' <summary>
	''' Builds a lookup of id_expediente in honorarios for one document. A caller can tell whether
	''' fee data exists from whether any row comes back.
	''' </summary>
	Public Function dbCmdExistenDocumentoHonorarios(ByVal IdExpediente As String, ByVal IdDocumento As String) As IDbCommand
        Dim sbSqlQuery As StringBuilder
        Try
            sbSqlQuery = New StringBuilder(154)
            sbSqlQuery.Append("SELECT id_expediente ")
            sbSqlQuery.Append("FROM honorarios")
            ' Both ids come in as strings and are converted with CDbl. For example "120" becomes
            ' 120, while an empty or non-numeric string throws and is logged before
            ' LogSavedException is raised.
            sbSqlQuery.Append(" WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(CDbl(IdExpediente)))
            sbSqlQuery.Append(" AND id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(CDbl(IdDocumento)))

            Return Database("DBCentral").NewCommand(sbSqlQuery.ToString)

        Catch ex As Exception
            If Not (dbCmdExistenDocumentoHonorarios Is Nothing) Then dbCmdExistenDocumentoHonorarios.Dispose() : dbCmdExistenDocumentoHonorarios = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSqlQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the full fee row for one document: reference, final and real fees, the initial and
    ''' final difficulty and price, and the motivo id.
    ''' </summary>
    Public Function dbCmdSelectDocumentoHonorarios(idExpediente As Integer, IdDocumento As Integer) As IDbCommand
        Dim sbSqlQuery As StringBuilder
        Try
            sbSqlQuery = New StringBuilder(274)
            ' The caller reads these ten columns in this order, so reordering the list changes
            ' what each position holds.
            sbSqlQuery.Append("SELECT Id_Expediente , id_documento , Honorarios_Referencia,Honorarios_Finales, Honorarios_Reales, Dificultad, Precio, Dificultad_Final, Precio_Final, Id_Motivo ")
            sbSqlQuery.Append(" FROM honorarios")
            sbSqlQuery.Append(" WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sbSqlQuery.Append(" AND id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))

            Return Database("DBCentral").NewCommand(sbSqlQuery.ToString)

        Catch ex As Exception
            If Not (dbCmdSelectDocumentoHonorarios Is Nothing) Then dbCmdSelectDocumentoHonorarios.Dispose() : dbCmdSelectDocumentoHonorarios = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSqlQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes the document's rows from honorarios. It matches on the same pair that
    ''' dbCmdInsertDocumentoHonorarios writes, so issuing this before the insert replaces the fee
    ''' row.
    ''' </summary>
    Public Function dbCmdDeleteDocumentoHonorarios(IdExpediente As Integer, IdDocumento As Integer) As IDbCommand
        Dim sbSqlQuery As StringBuilder
        Try
            sbSqlQuery = New StringBuilder(217)
            sbSqlQuery.Append("DELETE  from honorarios ")
            sbSqlQuery.Append(" WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sbSqlQuery.Append(" AND id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))

            Return Database("DBCentral").NewCommand(sbSqlQuery.ToString)

        Catch ex As Exception
            If Not (dbCmdDeleteDocumentoHonorarios Is Nothing) Then dbCmdDeleteDocumentoHonorarios.Dispose() : dbCmdDeleteDocumentoHonorarios = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSqlQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes the document's rows from honorarios_edificacion, a table that nothing in this module
    ''' inserts into or reads.
    ''' </summary>
    Public Function dbCmdDeleteDocumentoHonorariosEdificacion(IdExpediente As Integer, IdDocumento As Integer) As IDbCommand
        Dim sbSqlQuery As StringBuilder
        Try
            sbSqlQuery = New StringBuilder(217)
            sbSqlQuery.Append("DELETE  from honorarios_edificacion ")
            sbSqlQuery.Append(" WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sbSqlQuery.Append(" AND id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))

            Return Database("DBCentral").NewCommand(sbSqlQuery.ToString)

        Catch ex As Exception
            If Not (dbCmdDeleteDocumentoHonorariosEdificacion Is Nothing) Then dbCmdDeleteDocumentoHonorariosEdificacion.Dispose() : dbCmdDeleteDocumentoHonorariosEdificacion = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSqlQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes the document's rows from baremacion itself, separately from the
    ''' baremacion_otrostrabajos and baremacion_parametros rows handled above.
    ''' </summary>
    Public Function dbCmdDeleteDocumentoBaremacion(IdExpediente As Integer, IdDocumento As Integer) As IDbCommand
        Dim sbSqlQuery As StringBuilder
        Try
            sbSqlQuery = New StringBuilder(217)
            sbSqlQuery.Append("DELETE  from baremacion ")
            sbSqlQuery.Append(" WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sbSqlQuery.Append(" AND id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))

            Return Database("DBCentral").NewCommand(sbSqlQuery.ToString)

        Catch ex As Exception
            If Not (dbCmdDeleteDocumentoBaremacion Is Nothing) Then dbCmdDeleteDocumentoBaremacion.Dispose() : dbCmdDeleteDocumentoBaremacion = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSqlQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts the fee row read by dbCmdSelectDocumentoHonorarios. It writes twelve columns: the
    ''' two ids, the ten values shown, plus the date and user stamp.
    ''' </summary>
    Public Function dbCmdInsertDocumentoHonorarios(IdExpediente As Integer, IdDocumento As Integer, _
                                                    dHonorariosReferencia As Number, _
                                                    dHonorariosFinales As Number, _
                                                    dHonorariosReales As Number, _
                                                    dDificultad As Number, _
                                                    dPrecio As Number, _
                                                    dDificultadFinal As Number, _
                                                    dPrecioFinal As Number, _
                                                     idMotivo As Number, _
                                                     sUsuario As String) As IDbCommand
        Dim sbSqlQuery As StringBuilder
        Try
            sbSqlQuery = New StringBuilder(323)
            sbSqlQuery.Append("INSERT INTO honorarios ( id_expediente , id_documento , ")
            sbSqlQuery.Append("honorarios_referencia, honorarios_Finales , honorarios_Reales, ")
            ' The column order here fixes the order of the values below. Difficulty and price come
            ' before their final versions, and id_motivo comes last before the stamp.
            sbSqlQuery.Append(" dificultad, precio,dificultad_final, precio_final, id_motivo, ultima_modificacion_fecha , ultima_modificacion_usuario) ")
            sbSqlQuery.Append(" VALUES ( " & Database("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromNumber(dHonorariosReferencia))
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromNumber(dHonorariosFinales))
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromNumber(dHonorariosReales))
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromNumber(dDificultad))
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromNumber(dPrecio))
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromNumber(dDificultadFinal))
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromNumber(dPrecioFinal))
            ' idMotivo is typed as Number, like the amounts, and goes through the same FromNumber
            ' conversion.
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromNumber(idMotivo))
            ' As in the other inserts, the timestamp is taken when the text is built, and the user
            ' is stamped next to it.
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromDateTime(Now))
            sbSqlQuery.Append("," & Database("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

            Return Database("DBCentral").NewCommand(sbSqlQuery.ToString)

        Catch ex As Exception
            If Not (dbCmdInsertDocumentoHonorarios Is Nothing) Then dbCmdInsertDocumentoHonorarios.Dispose() : dbCmdInsertDocumentoHonorarios = Nothing
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSqlQuery = Nothing
        End Try
    End Function
#End Region

End Module
