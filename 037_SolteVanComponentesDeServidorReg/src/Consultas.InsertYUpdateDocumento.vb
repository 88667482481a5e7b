' Builds the SQL command objects used to create and change document rows and their related rows on
' the "DBCentral" database: documents, document counters, study notes for files and documents, and
' the colegiado and sociedad links of a document. Each function writes the SQL text into a
' StringBuilder, putting strings, dates and some numbers through the database's QueryLiteral
' helpers and appending other integers as they are, then returns a new IDbCommand from that
' database without running it. When audit columns are present, most functions append the column
' and value fragments from Generic.Databases.Audit. Any failure while building is written to the
' server log and rethrown as a LogSavedException, so callers never see the original exception
' type.
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos.Consultas
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports System.Text
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Module Consultas

#Region "INSERT"

#Region "Documentos"
    ''' <summary>
    ''' Genera un INSERT INTO Documento
    ''' </summary>
    Friend Function dbCmdInsertDocumento(ByVal iIdExpediente As Integer, _
                                         ByVal iIdTipoDocumentoTitulo As Integer, _
                                         ByVal sTitulo As String, _
                                         ByVal sTituloComplementario As String, _
                                         ByVal iTratamiento As Integer, _
                                         ByVal iTrabajoDe As Integer, _
                                         ByVal sObservaciones As String, _
                                         ByVal iIdObjetoWorkflow As Integer, _
                                         ByVal iIdObjetoAvisable As Integer, _
                                         ByVal iIdVisadoTramite As Integer, _
                                         ByVal dtFechaEntrada As Date, _
                                         ByVal iIdCarpeta As Integer, _
                                         ByVal iEnvioCompleto As Integer, _
                                         ByVal iIdDocumento As Integer, _
                                         ByVal iIdDelegacionTramite As Integer, _
                                         ByVal iIdDelegacionEconomica As Integer, _
                                         ByVal oAuditValues() As Object) As IDbCommand
        Dim oSbCmd As StringBuilder = Nothing

        Try
            Dim sAuditInsertString As String = ""
            Dim sAuditValuesString As String = ""

            ' The audit column list and the audit value list are set together in this block, so
            ' they stay in step: either both are added or both stay empty and the INSERT has only
            ' the business columns.
            If (Generic.Databases.Audit.IsAuditColumnsPresent()) Then
                sAuditInsertString = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditValuesString = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If


            oSbCmd = New StringBuilder(875)
            ' The column list is in its own order, not the parameter order; the appends below must
            ' follow this list one for one, so adding or moving a column means moving its value to
            ' the same place.
            oSbCmd.Append("INSERT INTO documentos ( id_expediente , id_documento , id_tipo_documento_titulo, titulo, Titulo_Complementario , id_tratamiento_formato ")
            oSbCmd.Append(", id_tipo_trabajo , id_visado_tramite , fecha_entrada , observaciones ")
            oSbCmd.Append(", id_objeto_unico_workflow , id_objeto_unico_avisable, id_carpeta, enviocompleto, id_delegacion_tramite, id_delegacion_economica " & sAuditInsertString)
            oSbCmd.Append(") VALUES ( ")
            ' Integer ids are appended through StringBuilder.Append, which writes the number's own
            ' text, while the type id, text and date values go through the QueryLiteral helpers of
            ' DBCentral.
            oSbCmd.Append(iIdExpediente)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdDocumento)
            oSbCmd.Append(" ," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoDocumentoTitulo))
            oSbCmd.Append(" , ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sTitulo))
            oSbCmd.Append(" , ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sTituloComplementario))
            oSbCmd.Append(" , ")
            oSbCmd.Append(iTratamiento)
            oSbCmd.Append(", ")
            oSbCmd.Append(iTrabajoDe)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdVisadoTramite)
            ' The date literal and the comma after it are written in one append, so the next value
            ' (observaciones) starts without its own separator.
            oSbCmd.Append(" ," & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntrada) & ", ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sObservaciones))
            oSbCmd.Append(" ")
            oSbCmd.Append(", ")
            oSbCmd.Append(iIdObjetoWorkflow)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdObjetoAvisable)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdCarpeta)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iEnvioCompleto)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdDelegacionTramite)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdDelegacionEconomica)
            ' The audit values come right after id_delegacion_economica with only a space before
            ' them, matching the place of sAuditInsertString in the column list.
            oSbCmd.Append(" " & sAuditValuesString)
            oSbCmd.Append(") ")

            ' The command is only created here; running it, and disposing it afterwards, is left
            ' to the caller.
            Return Database.Item("DBCentral").NewCommand(oSbCmd.ToString)
        Catch ex As Exception
            ' Releases any command held in the function's return variable before the error is
            ' reported, so nothing half-built is handed back.
            If Not dbCmdInsertDocumento Is Nothing Then
                dbCmdInsertDocumento.Dispose()
                dbCmdInsertDocumento = Nothing
            End If
            ' The exception is logged first and then replaced by a LogSavedException, so callers
            ' can tell the details are already in the log file.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            oSbCmd = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same INSERT as the shorter overload, plus three more columns filled from iIdTipoObra,
    ''' iIdTramitacionMunicipal and iIdTipoFase; callers choose the overload by whether they have
    ''' these values.
    ''' </summary>
    Friend Function dbCmdInsertDocumento(ByVal iIdExpediente As Integer, _
                                         ByVal iIdTipoDocumentoTitulo As Integer, _
                                         ByVal sTitulo As String, _
                                         ByVal sTituloComplementario As String, _
                                         ByVal iTratamiento As Integer, _
                                         ByVal iTrabajoDe As Integer, _
                                         ByVal sObservaciones As String, _
                                         ByVal iIdObjetoWorkflow As Integer, _
                                         ByVal iIdObjetoAvisable As Integer, _
                                         ByVal iIdVisadoTramite As Integer, _
                                         ByVal dtFechaEntrada As Date, _
                                         ByVal iIdCarpeta As Integer, _
                                         ByVal iEnvioCompleto As Integer, _
                                         ByVal iIdDocumento As Integer, _
                                         ByVal iIdDelegacionTramite As Integer, _
                                         ByVal iIdDelegacionEconomica As Integer, _
                                         ByVal iIdTipoObra As Integer, _
                                         ByVal iIdTramitacionMunicipal As Integer, _
                                         ByVal iIdTipoFase As Integer, _
                                         ByVal oAuditValues() As Object) As IDbCommand
        Dim oSbCmd As StringBuilder = Nothing

        Try
            Dim sAuditInsertString As String = ""
            Dim sAuditValuesString As String = ""

            If (Generic.Databases.Audit.IsAuditColumnsPresent()) Then
                sAuditInsertString = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditValuesString = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If


            oSbCmd = New StringBuilder(875)
            oSbCmd.Append("INSERT INTO documentos ( id_expediente , id_documento , id_tipo_documento_titulo, titulo, Titulo_Complementario , id_tratamiento_formato ")
            oSbCmd.Append(", id_tipo_trabajo , id_visado_tramite , fecha_entrada , observaciones ")
            ' The three extra columns come after id_delegacion_economica and before the audit
            ' columns; their values are appended in the same order further down.
            oSbCmd.Append(", id_objeto_unico_workflow , id_objeto_unico_avisable, id_carpeta, enviocompleto, id_delegacion_tramite, id_delegacion_economica, id_tipo_grupo_obra, id_tipo_autorizacion_municipal,id_tipo_fase " & sAuditInsertString)
            oSbCmd.Append(") VALUES ( ")
            oSbCmd.Append(iIdExpediente)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdDocumento)
            oSbCmd.Append(" ," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoDocumentoTitulo))
            oSbCmd.Append(" , ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sTitulo))
            oSbCmd.Append(" , ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sTituloComplementario))
            oSbCmd.Append(" , ")
            oSbCmd.Append(iTratamiento)
            oSbCmd.Append(", ")
            oSbCmd.Append(iTrabajoDe)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdVisadoTramite)
            oSbCmd.Append(" ," & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntrada) & ", ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sObservaciones))
            oSbCmd.Append(" ")
            oSbCmd.Append(", ")
            oSbCmd.Append(iIdObjetoWorkflow)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdObjetoAvisable)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdCarpeta)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iEnvioCompleto)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdDelegacionTramite)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdDelegacionEconomica)
            oSbCmd.Append(" , ")
            ' iIdTipoObra fills id_tipo_grupo_obra, iIdTramitacionMunicipal fills
            ' id_tipo_autorizacion_municipal and iIdTipoFase fills id_tipo_fase, all written as
            ' plain integers.
            oSbCmd.Append(iIdTipoObra)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdTramitacionMunicipal)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdTipoFase)
            oSbCmd.Append(" " & sAuditValuesString)
            oSbCmd.Append(") ")

            Return Database.Item("DBCentral").NewCommand(oSbCmd.ToString)
        Catch ex As Exception
            If Not dbCmdInsertDocumento Is Nothing Then
                dbCmdInsertDocumento.Dispose()
                dbCmdInsertDocumento = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            oSbCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds the counter row for a document, keyed by the same expediente and document ids as the
    ''' documentos row, with audit columns when they are present.
    ''' </summary>
    Friend Function dbCmdInsertDocumentoContadores(ByVal iIdExpediente As Integer, _
                                                    ByVal iIdDocumento As Integer, _
                                                    ByVal oAuditValues() As Object) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim oSbCmd As StringBuilder = Nothing

        Try
            Dim sAuditInsertString As String = ""
            Dim sAuditValuesString As String = ""

            If (Generic.Databases.Audit.IsAuditColumnsPresent()) Then
                sAuditInsertString = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditValuesString = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If


            oSbCmd = New StringBuilder(206)
            ' The audit column fragment follows Id_Documento with only a space before it, and its
            ' values are placed at the same position in the VALUES list below.
            oSbCmd.Append("Insert into Documentos_contadores (Id_Expediente,Id_Documento " & sAuditInsertString & " ) ")
            oSbCmd.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSbCmd.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oSbCmd.Append(" " & sAuditValuesString)
            oSbCmd.Append(" ) ")

            ' Unlike the functions that return from inside the Try, this one keeps the command in
            ' dbCmd and returns it after the Finally, so the Catch can dispose it if it was
            ' already created.
            dbCmd = Database.Item("DBCentral").NewCommand(oSbCmd.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            oSbCmd = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Removes the counter row of one document; both ids must match, so a pair with no row deletes
    ''' nothing, and no audit fragment is added.
    ''' </summary>
    Friend Function dbCmdDeleteDocumentoContadores(ByVal iIdExpediente As Integer, _
                                                    ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCmd As IDbCommand = Nothing
        Dim oSbCmd As StringBuilder = Nothing

        Try


            oSbCmd = New StringBuilder(206)
            oSbCmd.Append("DELETE FROM Documentos_contadores  ")
            ' Both ids are written with ToString instead of QueryLiteral.FromNumber, giving plain
            ' digits such as "WHERE Id_Expediente= 12 And Id_documento= 3".
            oSbCmd.Append(" WHERE Id_Expediente= " & iIdExpediente.ToString)
            oSbCmd.Append(" And Id_documento= " & iIdDocumento.ToString)


            dbCmd = Database.Item("DBCentral").NewCommand(oSbCmd.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            oSbCmd = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Uma query para actualizar la columna id_expediente de todas las tablas asociadas a un documento
    ''' </summary>
    Friend Function dbCmdUpdateIdExpedienteDeTabla(ByVal sNombreTabla As String, _
                                                   ByVal iIdExpediente As Integer, _
                                                   ByVal iIdExpedienteNuevo As Integer, _
                                                   ByVal iIdDocumento As Integer) As IDbCommand
        ' Moves the rows of one document in the given table from one file id to another; the table
        ' must have both id_expediente and id_documento columns, since both appear in the WHERE
        ' clause.
        Dim oSbCmd As StringBuilder = Nothing

        Try
            oSbCmd = New StringBuilder(766)
            ' The table name is put into the SQL as given, with no quoting, so it has to be a
            ' plain table name.
            oSbCmd.Append("UPDATE  " & sNombreTabla)
            ' The new id is appended as plain text while the old ids use FromNumber; for table T
            ' and ids 10 to 20 for document 3 the text is "UPDATE  T SET id_Expediente = 20 WHERE
            ' id_expediente = " plus the literals for 10 and 3.
            oSbCmd.Append(" SET id_Expediente = " & iIdExpedienteNuevo)
            oSbCmd.Append(" WHERE id_expediente = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSbCmd.Append(" AND id_documento = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            Return Database.Item("DBCentral").NewCommand(oSbCmd.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateIdExpedienteDeTabla Is Nothing Then
                dbCmdUpdateIdExpedienteDeTabla.Dispose()
                dbCmdUpdateIdExpedienteDeTabla = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            oSbCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Genera un UPDATE Documento
    ''' </summary>
    Friend Function dbCmdUpdateDocumento(ByVal iIdExpediente As Integer, _
                                         ByVal iIdTipoDocumentoTitulo As Integer, _
                                         ByVal sTitulo As String, _
                                         ByVal sTituloComplementario As String, _
                                         ByVal iTratamiento As Integer, _
                                         ByVal iTrabajoDe As Integer, _
                                         ByVal sObservaciones As String, _
                                         ByVal iIdVisadoTramite As Integer, _
                                         ByVal dtFechaEntrada As Date, _
                                         ByVal iIdCarpeta As Integer, _
                                         ByVal iIdDocumento As Integer, _
                                         ByVal iIdDelegacionTramite As Integer, _
                                         ByVal oAuditValues() As Object) As IDbCommand
        ' Builds a partial UPDATE: some columns are always set, others only when their argument is
        ' not a "no change" value. Empty or Nothing title, Nothing complementary title or
        ' observations, type id of zero or less, Date.MinValue and carpeta -1 each leave their
        ' column unchanged.
        Dim oSbCmd As StringBuilder = Nothing

        Try
            Dim sAuditValuesString As String = ""

            If (Generic.Databases.Audit.IsAuditColumnsPresent()) Then
                sAuditValuesString = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            oSbCmd = New StringBuilder(266)
            ' id_tratamiento_formato is always set first, so each later assignment, conditional or
            ' not, can start with a comma without leaving an empty SET list.
            oSbCmd.Append("UPDATE documentos SET  id_tratamiento_formato ")
            oSbCmd.Append("= ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iTratamiento))

            ' In VB a Nothing string compares equal to "", so both Nothing and an empty title
            ' leave titulo unchanged; a title cannot be cleared through this function.
            If sTitulo <> "" Then
                oSbCmd.Append(", titulo = ")
                oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sTitulo))
            End If

            ' Only Nothing skips this column; an empty string is still written, so passing ""
            ' clears the complementary title.
            If Not sTituloComplementario Is Nothing Then
                oSbCmd.Append(", Titulo_Complementario ")
                oSbCmd.Append("= ")
                oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sTituloComplementario))
            End If

            'si no viene con -1, se tiene que actualizar
            If (iIdTipoDocumentoTitulo > 0) Then
                ' The test is greater than zero, so 0 and every negative value, not only -1, keep
                ' the stored type id.
                oSbCmd.Append(" , id_tipo_Documento_titulo = ")
                oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoDocumentoTitulo))
            End If

            ' id_tipo_trabajo and, below, id_visado_tramite are always written, so callers must
            ' pass their current values even when they do not change.
            oSbCmd.Append(", id_tipo_trabajo = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iTrabajoDe))

            If Not sObservaciones Is Nothing Then
                oSbCmd.Append(", observaciones ")
                oSbCmd.Append("= ")
                oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sObservaciones))
            End If

            oSbCmd.Append(" , id_visado_tramite = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdVisadoTramite))

            ' Date.MinValue means "keep the entry date"; any other date, including a
            ' default-looking one, overwrites it.
            If Not dtFechaEntrada.Equals(Date.MinValue) Then
                oSbCmd.Append(", Fecha_Entrada = ")
                oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntrada))
            End If

            ' Only -1 skips id_carpeta; 0 or other negative values are written as given.
            If iIdCarpeta <> -1 Then
                oSbCmd.Append(", id_carpeta = ")
                oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCarpeta))
            End If
            ' The audit update fragment sits between the last assignment and WHERE with only a
            ' space before it. Example: empty title, Nothing notes and complementary title, type
            ' -1, MinValue and carpeta -1 leave only id_tratamiento_formato, id_tipo_trabajo,
            ' id_visado_tramite and the audit fragment in SET.
            oSbCmd.Append(" " & sAuditValuesString)
            oSbCmd.Append(" ")
            ' The WHERE clause uses both ids, so a single document of a file is changed; a pair
            ' with no row updates nothing.
            oSbCmd.Append("WHERE id_expediente = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSbCmd.Append(" And id_documento = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            Return Database.Item("DBCentral").NewCommand(oSbCmd.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateDocumento Is Nothing Then
                dbCmdUpdateDocumento.Dispose()
                dbCmdUpdateDocumento = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            oSbCmd = Nothing
        End Try
    End Function

    Friend Function dbCmdUpdateDocumentoTitulo(ByVal iIdExpediente As Integer, _
                                         ByVal iIdDocumento As Integer, _
                                         ByVal iIdTipoDocumentoTitulo As Integer, _
                                         ByVal sTitulo As String, _
                                         ByVal iTrabajoDe As Integer, _
                                         ByVal oAuditValues() As Object) As IDbCommand
        ' Sets title, title type and work type together with no "no change" values: every argument
        ' is written, so a -1 type id or an empty title is stored as given.
        Dim oSbCmd As StringBuilder = Nothing

        Try
            Dim sAuditValuesString As String = ""

            If (Generic.Databases.Audit.IsAuditColumnsPresent()) Then
                sAuditValuesString = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If


            oSbCmd = New StringBuilder(266)
            oSbCmd.Append("UPDATE documentos Set titulo = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sTitulo))

            oSbCmd.Append(" , id_tipo_Documento_titulo = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoDocumentoTitulo))

            oSbCmd.Append(", id_tipo_trabajo = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iTrabajoDe))

            oSbCmd.Append(" " & sAuditValuesString)
            oSbCmd.Append(" ")
            oSbCmd.Append("WHERE id_expediente = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSbCmd.Append(" And id_documento = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            Return Database.Item("DBCentral").NewCommand(oSbCmd.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateDocumentoTitulo Is Nothing Then
                dbCmdUpdateDocumentoTitulo.Dispose()
                dbCmdUpdateDocumentoTitulo = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            oSbCmd = Nothing
        End Try
    End Function

    Friend Function dbCmdUpdateDocumentoEnvioAdministracion(ByVal iIdExpediente As Integer, _
                                         ByVal iIdDocumento As Integer, _
                                         ByVal iIdEnvioAdministracion As Byte, _
                                         ByVal oAuditValues() As Object) As IDbCommand
        ' Sets only envio_administracion for one document; the Byte value is passed through
        ' FromNumber like the ids.
        Dim oSbCmd As StringBuilder = Nothing

        Try
            Dim sAuditValuesString As String = ""

            If (Generic.Databases.Audit.IsAuditColumnsPresent()) Then
                sAuditValuesString = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If


            oSbCmd = New StringBuilder(266)
            oSbCmd.Append("UPDATE documentos Set envio_administracion = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEnvioAdministracion))

            oSbCmd.Append(" " & sAuditValuesString)
            oSbCmd.Append(" ")
            oSbCmd.Append("WHERE id_expediente = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSbCmd.Append(" And id_documento = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            Return Database.Item("DBCentral").NewCommand(oSbCmd.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateDocumentoEnvioAdministracion Is Nothing Then
                dbCmdUpdateDocumentoEnvioAdministracion.Dispose()
                dbCmdUpdateDocumentoEnvioAdministracion = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            oSbCmd = Nothing
        End Try
    End Function

    Friend Function dbCmdUpdateExpedienteObservacionesEstudio(ByVal iIdExpediente As Integer, _
                                         ByVal sObservacion As String, _
                                         ByVal oAuditValues() As Object) As IDbCommand
        ' Keyed only by id_expediente, so every study note row of that file gets the same
        ' observaciones; if no row exists nothing is changed, and the insert function below
        ' creates it.
        Dim oSbCmd As StringBuilder = Nothing

        Try
            Dim sAuditValuesString As String = ""

            If (Generic.Databases.Audit.IsAuditColumnsPresent()) Then
                sAuditValuesString = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If


            oSbCmd = New StringBuilder(266)
            oSbCmd.Append("UPDATE expedientes_observaciones_estudio Set observaciones = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sObservacion))

            oSbCmd.Append(" " & sAuditValuesString)
            oSbCmd.Append(" ")
            oSbCmd.Append("WHERE id_expediente = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))


            Return Database.Item("DBCentral").NewCommand(oSbCmd.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateExpedienteObservacionesEstudio Is Nothing Then
                dbCmdUpdateExpedienteObservacionesEstudio.Dispose()
                dbCmdUpdateExpedienteObservacionesEstudio = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            oSbCmd = Nothing
        End Try
    End Function

    Friend Function dbCmdInsertExpedienteObservacionesEstudio(ByVal iIdExpediente As Integer, _
                                        ByVal sObservacion As String, oAuditValues() As Object) As IDbCommand
        ' Adds the study note of a file. The last-change date and user are written into the SQL by
        ' this function itself instead of using the audit column fragments.
        Dim oSbCmd As StringBuilder = Nothing

        Try
            Dim sAuditValuesString As String = ""

            If (Generic.Databases.Audit.IsAuditColumnsPresent()) Then
                sAuditValuesString = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            oSbCmd = New StringBuilder(266)
            oSbCmd.Append("INSERT expedientes_observaciones_estudio  " & " ")
            oSbCmd.Append(" (id_expediente,  observaciones, ultima_modificacion_Fecha, ultima_modificacion_usuario) ")
            oSbCmd.Append(" VALUES ( ")
            oSbCmd.Append(iIdExpediente)
            oSbCmd.Append(" , ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sObservacion))
            oSbCmd.Append(" , ")
            ' Now is read when the command is built, not when it runs, so a command that is
            ' executed later stores the build time.
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            oSbCmd.Append(" , ")
            ' The user is taken from the first element of oAuditValues; an empty or Nothing array
            ' raises an exception here, which is logged and rethrown as LogSavedException.
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(CStr(oAuditValues(0))))

            oSbCmd.Append(" ) ")

            Return Database.Item("DBCentral").NewCommand(oSbCmd.ToString)
        Catch ex As Exception
            If Not dbCmdInsertExpedienteObservacionesEstudio Is Nothing Then
                dbCmdInsertExpedienteObservacionesEstudio.Dispose()
                dbCmdInsertExpedienteObservacionesEstudio = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            oSbCmd = Nothing
        End Try
    End Function

    Friend Function dbCmdUpdateDocumentoObservacionesEstudio(ByVal iIdExpediente As Integer, _
                                         ByVal iIdDocumento As Integer, _
                                         ByVal sObservacion As String, _
                                         ByVal oAuditValues() As Object) As IDbCommand
        ' Updates the study note of one document, matched on both file and document ids, with the
        ' audit update fragment before the WHERE clause.
        Dim oSbCmd As StringBuilder = Nothing

        Try
            Dim sAuditValuesString As String = ""

            If (Generic.Databases.Audit.IsAuditColumnsPresent()) Then
                sAuditValuesString = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If


            oSbCmd = New StringBuilder(766)
            oSbCmd.Append("UPDATE documentos_observaciones_estudio Set observaciones = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sObservacion))

            oSbCmd.Append(" " & sAuditValuesString)
            oSbCmd.Append(" ")
            oSbCmd.Append("WHERE id_expediente = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSbCmd.Append(" And id_documento = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            Return Database.Item("DBCentral").NewCommand(oSbCmd.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateDocumentoObservacionesEstudio Is Nothing Then
                dbCmdUpdateDocumentoObservacionesEstudio.Dispose()
                dbCmdUpdateDocumentoObservacionesEstudio = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            oSbCmd = Nothing
        End Try
    End Function

    Friend Function dbCmdInsertDocumentoObservacionesEstudio(ByVal iIdExpediente As Integer, _
                                         ByVal iIdDocumento As Integer, _
                                         ByVal sObservacion As String, _
                                         ByVal oAuditValues() As Object) As IDbCommand
        ' Adds the study note of one document; like the file version it writes the build-time Now
        ' and the user from oAuditValues(0) itself, so that array must have at least one element.
        Dim oSbCmd As StringBuilder = Nothing

        Try
            Dim sAuditValuesString As String = ""

            If (Generic.Databases.Audit.IsAuditColumnsPresent()) Then
                sAuditValuesString = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If


            oSbCmd = New StringBuilder(766)
            oSbCmd.Append("INSERT documentos_observaciones_estudio  " & " ")
            oSbCmd.Append(" (id_expediente, id_documento, observaciones, ultima_modificacion_Fecha, ultima_modificacion_usuario) ")
            oSbCmd.Append(" VALUES ( ")
            oSbCmd.Append(iIdExpediente)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdDocumento)
            oSbCmd.Append(" , ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sObservacion))
            oSbCmd.Append(" , ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            oSbCmd.Append(" , ")
            ' CStr turns the first audit value into text before FromString quotes it, so a value
            ' that cannot convert to String fails here and goes through the Catch.
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(CStr(oAuditValues(0))))

            oSbCmd.Append(" ) ")

            Return Database.Item("DBCentral").NewCommand(oSbCmd.ToString)
        Catch ex As Exception
            If Not dbCmdInsertDocumentoObservacionesEstudio Is Nothing Then
                dbCmdInsertDocumentoObservacionesEstudio.Dispose()
                dbCmdInsertDocumentoObservacionesEstudio = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            oSbCmd = Nothing
        End Try
    End Function

    Friend Function dbCmdUpdateDocumentoDelegacionEntrega(ByVal iIdExpediente As Integer, _
                                         ByVal iIdDocumento As Integer, _
                                         ByVal iIdDelegacionEntrega As Number, _
                                         ByVal oAuditValues() As Object) As IDbCommand
        ' Sets the delivering delegation of one document; the value is passed to FromNumber as
        ' received, with no "no change" value.
        Dim oSbCmd As StringBuilder = Nothing

        Try
            Dim sAuditValuesString As String = ""

            If (Generic.Databases.Audit.IsAuditColumnsPresent()) Then
                sAuditValuesString = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If


            oSbCmd = New StringBuilder(766)
            oSbCmd.Append("UPDATE documentos Set id_delegacion_entrega = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacionEntrega))

            oSbCmd.Append(" " & sAuditValuesString)
            oSbCmd.Append(" ")
            oSbCmd.Append("WHERE id_expediente = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSbCmd.Append(" And id_documento = ")
            oSbCmd.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            Return Database.Item("DBCentral").NewCommand(oSbCmd.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateDocumentoDelegacionEntrega Is Nothing Then
                dbCmdUpdateDocumentoDelegacionEntrega.Dispose()
                dbCmdUpdateDocumentoDelegacionEntrega = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            oSbCmd = Nothing
        End Try
    End Function
#End Region

#Region "Colegiado de documento"
    Friend Function dbCmdInsertColegiadoSociedadDeDocumento(ByVal iIdExpediente As Integer, _
                                                   ByVal iIdDocumento As Integer, _
                                                   ByVal iIdSociedad As Integer, _
                                                   ByVal iIdColegiado As Integer, _
                                                   ByVal fPorcentaje As Single, _
                                                   ByVal iFirma As Integer, _
                                                   ByVal sInsertInto As String, _
                                                   ByVal sInsertValues As String) As IDbCommand
        ' Links a document to a sociedad and a colegiado with a percentage and a signature flag;
        ' the extra column and value fragments come from the caller instead of the Audit helpers.
        Dim oSbCmd As StringBuilder = Nothing

        Try
            oSbCmd = New StringBuilder(500)
            oSbCmd.Append("INSERT INTO documentos_colegiados_sociedades ( id_expediente , id_documento, ")
            oSbCmd.Append("id_colegiado_sociedad , id_colegiado, porcentaje, Firma ")
            ' sInsertInto is appended directly after Firma with no separator added here, so any
            ' leading comma must be in the caller's text, and sInsertValues must list the matching
            ' values in the same order.
            oSbCmd.Append(sInsertInto)
            oSbCmd.Append(") VALUES ( ")
            oSbCmd.Append(iIdExpediente)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdDocumento)
            oSbCmd.Append(" , ")
            ' iIdSociedad fills the id_colegiado_sociedad column, the third in the column list.
            oSbCmd.Append(iIdSociedad)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdColegiado)
            oSbCmd.Append(" , ")
            ' A string joined with & is never Nothing, so this If always yields a space followed
            ' by the percentage literal.
            oSbCmd.Append(If(" " & Database.Item("DBCentral").QueryLiteral.FromNumber(fPorcentaje), ""))

            oSbCmd.Append(" , ")
            oSbCmd.Append(iFirma)
            oSbCmd.Append(" ")
            oSbCmd.Append(sInsertValues)
            oSbCmd.Append(")")

            Return Database.Item("DBCentral").NewCommand(oSbCmd.ToString)
        Catch ex As Exception
            If Not dbCmdInsertColegiadoSociedadDeDocumento Is Nothing Then
                dbCmdInsertColegiadoSociedadDeDocumento.Dispose()
                dbCmdInsertColegiadoSociedadDeDocumento = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            oSbCmd = Nothing
        End Try
    End Function

    Friend Function dbCmdInsertColegiadoDeDocumento(ByVal iIdExpediente As Integer, _
                                                   ByVal iIdDocumento As Integer, _
                                                   ByVal iIdColegiado As Integer, _
                                                   ByVal fPorcentaje As Single, _
                                                   ByVal iGestionCobro As Integer, _
                                                   ByVal iFirma As Integer, _
                                                   ByVal iIdIrpf As Integer, _
                                                   ByVal iIdCanal As Integer, _
                                                   ByVal sInsertInto As String, _
                                                   ByVal sInsertValues As String) As IDbCommand
        ' Links a colegiado to a document with percentage, collection mode, signature, IRPF and
        ' channel ids; as with the sociedad version, the extra fragments come from the caller and
        ' must match each other.
        Dim oSbCmd As StringBuilder = Nothing

        Try
            oSbCmd = New StringBuilder(500)
            oSbCmd.Append("INSERT INTO documentos_colegiados ( id_expediente , id_documento , ")
            oSbCmd.Append("id_colegiado , porcentaje , id_gestion_cobro , firma, id_irpf, id_Canal ")
            ' The caller's column fragment follows id_Canal directly, so it must bring its own
            ' leading separator.
            oSbCmd.Append(sInsertInto)
            oSbCmd.Append(") VALUES ( ")
            oSbCmd.Append(iIdExpediente)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdDocumento)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdColegiado)
            oSbCmd.Append(" , ")
            oSbCmd.Append(If(" " & Database.Item("DBCentral").QueryLiteral.FromNumber(fPorcentaje), ""))

            oSbCmd.Append(" , ")
            oSbCmd.Append(iGestionCobro)
            oSbCmd.Append(" , ")
            oSbCmd.Append(iFirma)
            oSbCmd.Append(" ")
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdIrpf)
            oSbCmd.Append(" ")
            oSbCmd.Append(" , ")
            oSbCmd.Append(iIdCanal)
            ' sInsertValues is appended right after the iIdCanal digits with no space, so it must
            ' start with its own separator, for example a comma, to keep the value list valid.
            oSbCmd.Append(sInsertValues)
            oSbCmd.Append(")")

            Return Database.Item("DBCentral").NewCommand(oSbCmd.ToString)
        Catch ex As Exception
            If Not dbCmdInsertColegiadoDeDocumento Is Nothing Then
                dbCmdInsertColegiadoDeDocumento.Dispose()
                dbCmdInsertColegiadoDeDocumento = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            oSbCmd = Nothing
        End Try
    End Function

#End Region


#End Region
End Module
