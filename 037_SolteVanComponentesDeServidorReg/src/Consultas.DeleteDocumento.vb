' Builds IDbCommand objects for the database registered as "DBCentral" that update, read, insert
' and delete rows tied to a document, which is keyed by expediente plus document id, and to its
' related tables. Each function writes the SQL into a StringBuilder, puts values in through the
' connection's QueryLiteral helpers or as plain text, and passes the finished string to
' NewCommand. No function runs its command, so running and disposing it is left to the caller. On
' any exception a builder writes it to the log with SaveErrorInLogFile and throws a new
' LogSavedException, so callers only ever see that type. The SQL Server provider gets its own
' syntax or helper, and every other provider takes the alternative branch.
Imports System.Text

Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Imports SolteVan.ComponentesDeServidor.Seguridad

Partial Public Module Consultas

#Region " Documentos "

    ''' <summary>
    ''' Marks one document as void (Anulado=1) and puts the void text in front of its complementary
    ''' title in the same statement. The expediente and document ids are appended as plain integers,
    ''' while the void text goes in through QueryLiteral.FromString.
    ''' </summary>
    Friend Function dbCmdUpdateDocumentoAnuladoTituloComplementario(ByVal iIdExpediente As Integer, _
            ByVal iIdDocumento As Integer, _
            ByVal sStringAnulado As String, _
            ByVal sAuditUpdate As String) As IDbCommand

        ' This is only the starting capacity of the StringBuilder; longer text makes it grow, so
        ' the value does not cap the statement length.
        Const cnMaxStringLength As Integer = 295

        Dim sbCommand As StringBuilder
        Dim dbCmd As IDbCommand


        Try
            sbCommand = New System.Text.StringBuilder(cnMaxStringLength)
            ' The void text is prefixed to the existing title with a space between. For
            ' example, "ANULADO" and "Plano A" give "ANULADO Plano A". Running the command
            ' twice prefixes it twice.
            ' A null title leaves the void text alone: T-SQL ISNULL on SQL Server, IIf(IsNull()) on
            ' TorneRa's Access file, which has no COALESCE.
            If Database.item("DBCentral").CurrentDBProvider = Generic.Databases.Database.SupportedDBProviders.SqlServer Then
                sbCommand.Append("UPDATE documentos SET Anulado=1,titulo_complementario = " & _
                    Database.item("DBCentral").QueryLiteral.FromString(sStringAnulado) & " + ISNULL(' '+ titulo_Complementario, '') ")
            Else
                sbCommand.Append("UPDATE documentos SET Anulado=1,titulo_complementario = " & _
                    Database.item("DBCentral").QueryLiteral.FromString(sStringAnulado) & " + IIf(IsNull(titulo_Complementario), '', ' '+ titulo_Complementario) ")
            End If
            ' The audit fragment lands between the SET list and WHERE. It must therefore be empty
            ' or continue the SET list, for example by starting with a comma, or the statement is
            ' malformed.
            sbCommand.Append(" " & sAuditUpdate)
            sbCommand.Append(" WHERE id_expediente = ")
            ' StringBuilder.Append(Integer) writes the number as decimal text, so expediente 12
            ' and document 4 give "WHERE id_expediente = 12 AND id_documento = 4 ".
            sbCommand.Append(iIdExpediente)
            sbCommand.Append(" AND id_documento = ")
            sbCommand.Append(iIdDocumento)
            sbCommand.Append(" ")

            ' NewCommand only creates the command from the text; nothing is executed against the
            ' database here.
            dbCmd = Database.item("DBCentral").NewCommand(sbCommand.ToString)


        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                ' A command that was already created is disposed before the error is reported,
                ' because the caller will never receive it.
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepciòn
            SaveErrorInLogFile(ex)
            ' The new exception carries no inner exception, so the original error's details exist
            ' only in the log written just before.
            Throw New LogSavedException()
        Finally
            ' Runs on both the success and the failure path and only drops the builder; the
            ' command returned below is unaffected.
            sbCommand = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Sets the enviocompleto flag on every documentos row that carries the given workflow object
    ''' id. The filter does not use the expediente, so it can touch several documents at once.
    ''' </summary>
    Public Function dbCmdUpdateEnvioCompletoObjetoWorkflow(ByVal iIdObjetoWorkFlow As Integer, ByVal bCompleto As Boolean, ByVal sAuditUpdate As String) As IDbCommand

        Const cnMaxStringLength As Integer = 295

        Dim sbCommand As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbCommand = New System.Text.StringBuilder(cnMaxStringLength)
            ' IIf turns the Boolean into SQL text: True gives "SET enviocompleto = 1 " and False
            ' gives "... = 0 ". The trailing space separates it from the audit fragment, which is
            ' appended with no space of its own.
            sbCommand.Append("UPDATE documentos SET enviocompleto = " & IIf(bCompleto, "1", "0") & " ")
            sbCommand.Append(sAuditUpdate)
            sbCommand.Append(" WHERE id_objeto_unico_workflow = ")
            sbCommand.Append(iIdObjetoWorkFlow)
            sbCommand.Append(" ")

            dbCmd = Database.item("DBCentral").NewCommand(sbCommand.ToString)


        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepciòn
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbCommand = Nothing
        End Try

        Return dbCmd

    End Function

#End Region

#Region " Encargantes_Representantes "

    ''' <summary>
    ''' Inserts one link row between an encargante and a representante for a given document, adding
    ''' the extended audit columns when the database has them.
    ''' </summary>
    Friend Function dbCmdInsertRepresentante(ByVal iIdExpediente As Integer, _
        ByVal iIdDocumento As Integer, _
        ByVal iIdEncargante As Integer, _
        ByVal iIdRepresentante As Integer, _
        ByVal oAuditValues() As Object) As IDbCommand

        Const cnMaxStringLength As Integer = 528

        Dim sbInsert As StringBuilder
        Dim dbCmd As IDbCommand

        Dim sSqlIntoAuditString As String
        Dim sSqlValuesAuditString As String

        Try
            sbInsert = New StringBuilder(cnMaxStringLength)

            ' When the audit columns are absent, both audit strings stay Nothing.
            ' StringBuilder.Append(Nothing) adds nothing, so the statement becomes a plain
            ' four-column insert.
            If Generic.Databases.Audit.IsAuditColumnsPresent() Then
                ' Obtener strings de campos para insertar auditoria extendida
                sSqlIntoAuditString = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns()
                ' The values fragment is built from oAuditValues and must line up, item for item,
                ' with the column fragment from the previous line, since both are spliced into the
                ' same INSERT.
                sSqlValuesAuditString = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)

            End If

            sbInsert.Append("INSERT INTO encargantes_representantes ( id_expediente , id_documento ")
            sbInsert.Append(", id_encargante , id_representante  ")
            ' The column fragment is appended right after id_representante and before the closing
            ' parenthesis. The values fragment goes in at the matching place after the four ids.
            sbInsert.Append(sSqlIntoAuditString)
            sbInsert.Append(") VALUES ( ")
            ' The four ids go in the same order as the column list above (expediente, documento,
            ' encargante, representante), each rendered through QueryLiteral.FromNumber.
            sbInsert.Append(" " & Database.item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " , " & _
                Database.item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            sbInsert.Append(", " & Database.item("DBCentral").QueryLiteral.FromNumber(iIdEncargante) & " , " & _
                Database.item("DBCentral").QueryLiteral.FromNumber(iIdRepresentante) & " ")
            sbInsert.Append(" ")
            sbInsert.Append(sSqlValuesAuditString)
            sbInsert.Append(" ) ")

            dbCmd = Database.item("DBCentral").NewCommand(sbInsert.ToString)


        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepciòn
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbInsert = Nothing
        End Try

        Return dbCmd

    End Function

#End Region

#Region "Selects para crear en otros expedientes"

    'Este select devuelve los id_domicilio del objeto
    Friend Function dbCmdSelectIdDomicilios(iIdExpediente As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sql = New StringBuilder(297)
            sql.Append("SELECT id_domicilio ")
            sql.Append("FROM datos_objetos_domicilios ")
            sql.Append("WHERE id_objeto_con_domicilio = ")
            ' The expediente id is matched against id_objeto_con_domicilio, so the query returns
            ' the addresses linked to that object.
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' Only links whose fecha_final is null are returned, which leaves out links that have
            ' already been closed.
            sql.Append(" AND fecha_final is null ")
            dbCmd = Database.item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepción
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sql = Nothing

        End Try
        Return dbCmd
    End Function


    'Este select devuelvela id_archivo de la estructura de tipo documento
    'Es el documento que hemos importado de origen a destino
    Friend Function dbCmdSelectIdentificadorArchivo(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sql = New StringBuilder(297)
            sql.Append("SELECT id_archivo ")
            sql.Append("FROM Estructura_Documental ")
            ' Because of the inner join, a structure with no rows in
            ' Estructura_Documental_Archivos adds nothing to the result, and a structure with
            ' several files returns one row per file.
            sql.Append("INNER JOIN Estructura_Documental_Archivos ON ")
            sql.Append("Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura ")
            sql.Append("WHERE ( ((Estructura_Documental.Id_Documento) = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sql.Append(") AND ((Estructura_Documental.Id_Expediente) = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(") ")
            ' When the ActivarTraza setting equals 1, the result keeps only structures whose
            ' Importada_Version_procedencia is null or 0. With any other setting, structures are
            ' not filtered on that column.
            If System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                sql.Append(" AND ( (Estructura_Documental.Importada_Version_procedencia) is null  " & _
                    " or  (Estructura_Documental.Importada_Version_procedencia)=0  ) ")
            End If
            ' Closes the outer parenthesis opened right after WHERE, so the optional ActivarTraza
            ' condition stays inside the same grouped condition as the two id tests.
            sql.Append(") ")

            dbCmd = Database.item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepción
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sql = Nothing

        End Try
        Return dbCmd
    End Function


    ''' <summary>
    ''' Finds the delegación that serves an address's municipality for a given processing
    ''' delegation. It joins the two tables through id_municipio in the WHERE clause instead of a
    ''' JOIN.
    ''' </summary>
    Friend Function dbCmdSelectIdDelegacion(ByVal iIdDomicilio As Integer, ByVal iIdDelegacionTramite As Integer) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sql = New StringBuilder(297)
            sql.Append("SELECT Id_Delegacion ")
            sql.Append("FROM datos_domicilios, tipos_municipios_delegaciones ")
            sql.Append("WHERE datos_domicilios.id_domicilio = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdDomicilio))
            sql.Append(" AND datos_domicilios.id_municipio = tipos_municipios_delegaciones.Id_municipio ")
            sql.Append(" AND tipos_municipios_delegaciones.id_delegacion_tramite= ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdDelegacionTramite))
            ' Only municipality-to-delegation mappings with no fecha_final are considered, so
            ' mappings that have ended are ignored.
            sql.Append(" AND tipos_municipios_delegaciones.fecha_final is null ")
            dbCmd = Database.item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepción
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sql = Nothing

        End Try
        Return dbCmd
    End Function

#End Region

    ''' <summary>
    ''' Returns every column of every documentos row that belongs to the expediente.
    ''' </summary>
    Friend Function dbCmdSelectTablaDocumentosDeExpediente(ByVal iIdExpediente As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sql = New StringBuilder(153)   '  =  17 + 63 + 42 + 31    '153
            sql.Append("SELECT * ")
            sql.Append("FROM documentos ")
            sql.Append("WHERE id_expediente = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(" ")
            dbCmd = Database.item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepión
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sql = Nothing

        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' sEnvioCompleto is appended as SQL text exactly as given, not through QueryLiteral. A caller
    ''' passing "1" gets "WHERE enviocompleto = 1".
    ''' </summary>
    Friend Function dbCmdSelectTodosDocumentosConEnvioCompleto(sEnvioCompleto As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sql = New StringBuilder(153)   '  =  17 + 63 + 42 + 31    '153
            sql.Append("SELECT * ")
            sql.Append("FROM documentos ")
            sql.Append("WHERE enviocompleto = " & sEnvioCompleto)
            dbCmd = Database.item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepión
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sql = Nothing

        End Try
        Return dbCmd
    End Function


    ''' <summary>
    ''' Same filter as the previous function but limited to one expediente; sEnvioCompleto again
    ''' goes in verbatim, so "0" with expediente 12 compares enviocompleto with 0 for expediente 12.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosConEnvioCompleto(iIdExpediente As Integer, sEnvioCompleto As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sql = New StringBuilder(153)   '  =  17 + 63 + 42 + 31    '153
            sql.Append("SELECT * ")
            sql.Append("FROM documentos ")
            sql.Append("WHERE enviocompleto = " & sEnvioCompleto & " AND id_expediente = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))

            sql.Append(" ")
            dbCmd = Database.item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepión
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sql = Nothing

        End Try
        Return dbCmd
    End Function


    ''' <summary>
    ''' Reads only the envioCompleto column of a single document, identified by both document and
    ''' expediente id.
    ''' </summary>
    Friend Function dbCmdSelectDocumentoEnvioCompleto(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sql = New StringBuilder(153)   '  =  17 + 63 + 42 + 31    '153
            sql.Append("SELECT envioCompleto ")
            sql.Append("FROM documentos ")
            sql.Append("WHERE id_documento = " & Database.item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " AND id_expediente = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(" ")
            dbCmd = Database.item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepciòn
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sql = Nothing

        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Counts the documentos_relacionados rows in which this document appears in the id_documento
    ''' column. The delete further down matches id_documento_rel instead, so the two do not look at
    ''' the same column.
    ''' </summary>
    Friend Function dbCmdSelectCountDocumentosRelacionados(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sql = New StringBuilder(153)   '  =  17 + 63 + 42 + 31    '153
            sql.Append("SELECT Count(*) ")
            sql.Append("FROM documentos_relacionados ")
            sql.Append("WHERE id_expediente = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append("AND id_documento = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sql.Append(" ")
            dbCmd = Database.item("DBCentral").NewCommand(sql.ToString)


        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepciòn
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sql = Nothing

        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Selects the later documents of the same expediente, those with a higher id_documento, whose
    ''' id_doc_encomenda points back at this document. The same id is used for both conditions.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosPosterioresDeEncomenda(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sql = New StringBuilder(153)   '  =  17 + 63 + 42 + 31    '153
            sql.Append("SELECT * ")
            sql.Append("FROM documentos ")
            sql.Append("WHERE id_expediente = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append("AND id_documento > ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sql.Append("AND id_doc_encomenda = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            dbCmd = Database.item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepciòn
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sql = Nothing

        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns the id_doc_encomenda stored on a single document, the reverse direction of the
    ''' lookup above.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosEncomendaDeDocumento(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sql = New StringBuilder(153)   '  =  17 + 63 + 42 + 31    '153
            sql.Append("SELECT id_doc_encomenda ")
            sql.Append("FROM documentos ")
            sql.Append("WHERE id_expediente = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append("AND id_documento = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            dbCmd = Database.item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepciòn
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sql = Nothing

        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Deletes every row of the given table that belongs to the document. The table name is pasted
    ''' into the SQL as given, so the table must have Id_Expediente and Id_Documento columns.
    ''' </summary>
    Public Function dbCmdDeleteGenericoDocumento(ByVal iIdExpediente As Integer, _
                                   ByVal iIdDocumento As Integer, _
                                   ByVal sNombreTabla As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sql = New StringBuilder(300)
            sql.Append("Delete From " & sNombreTabla & " ")

            ' Both keys are required, so rows of other documents in the same expediente are left
            ' alone.
            sql.Append("where Id_Expediente = " & Database.item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sql.Append("and Id_Documento = " & Database.item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")

            dbCmd = Database.item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepciòn
            SaveErrorInLogFile(ex, iIdExpediente, iIdDocumento, sNombreTabla)
            ' The log entry above also records the expediente, document and table name, so a
            ' failure can be traced to the table being cleared.
            Throw New LogSavedException()

        Finally
            sql = Nothing

        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Moves all rows of the named table from one document to another inside the same expediente by
    ''' rewriting id_documento.
    ''' </summary>
    Public Function dbCmUpdateGenericoEnTablaDocumentoDeIdDocumento(ByVal iIdExpediente As Integer, _
                                                    ByVal iIdDocumento As Integer, ByVal iIdDocumentoNuevo As Integer, _
                                                    ByVal sNombreTabla As String) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sql = New StringBuilder(300)
            ' The new id is written with ToString rather than FromNumber. Moving document 4 to 6
            ' in expediente 12 gives "update T set id_documento= 6 where Id_Expediente = 12 And
            ' Id_Documento = 4".
            sql.Append("update " & sNombreTabla & " set id_documento= " & iIdDocumentoNuevo.ToString)
            sql.Append(" where Id_Expediente = " & Database.item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sql.Append("And Id_Documento = " & Database.item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")

            dbCmd = Database.item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepciòn
            SaveErrorInLogFile(ex, iIdExpediente, iIdDocumento, sNombreTabla)
            Throw New LogSavedException()

        Finally
            sql = Nothing

        End Try
        Return dbCmd
    End Function


    ''' <summary>
    ''' Removes the relations in which this document is the related side (id_documento_rel) within
    ''' its expediente; rows where it sits in id_documento are left alone.
    ''' </summary>
    Friend Function dbCmdDeleteDocumentosRelacionados(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sql = New StringBuilder(153)   '  =  17 + 63 + 42 + 31    '153
            sql.Append("DELETE ")
            sql.Append("FROM documentos_relacionados ")
            sql.Append("WHERE id_expediente = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append("And id_documento_rel = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sql.Append(" ")

            dbCmd = Database.item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepciòn
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sql = Nothing

        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Deletes the file links of every structure that belongs to the document, found through a
    ''' subquery on estructura_documental. This must run before those structures are deleted;
    ''' otherwise the subquery finds no ids and the file rows stay behind.
    ''' </summary>
    Friend Function dbCmdDeleteEstructuraDocumentalArchivos(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sql = New StringBuilder(153)   '  =  17 + 63 + 42 + 31    '153
            sql.Append("DELETE ")
            sql.Append("FROM estructura_documental_archivos ")
            sql.Append("WHERE id_estructura In (")
            sql.Append("Select id_estructura ")
            sql.Append("from estructura_documental ")
            sql.Append("WHERE id_expediente = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(" And id_documento = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sql.Append(") ")

            dbCmd = Database.item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepciòn
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sql = Nothing

        End Try
        Return dbCmd
    End Function


    ''' <summary>
    ''' Marks the document's surfaces as removed by stamping Fecha_Eliminacion instead of deleting
    ''' the rows. Rows that were already marked get their date overwritten, because the WHERE clause
    ''' does not test Fecha_Eliminacion.
    ''' </summary>
    Friend Function dbCmdDeleteSuperficiesDocumento(ByVal iIdExpediente As Integer, _
                                    ByVal iIdDocumento As Integer, _
                                    ByVal oAuditUpdate() As Object) As IDbCommand


        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            Dim sSqlString As String = ""
            ' Obtener strings de campos para actualizar auditoria extendida
            If Generic.Databases.Audit.IsAuditColumnsPresent() Then
                ' The audit fragment is built from oAuditUpdate and stays empty when the database
                ' has no audit columns.
                sSqlString = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If
            sql = New StringBuilder(253)

            sql.Append("UPDATE Documentos_Superficies_Baremar Set ")
            ' Now is the clock of the machine building the command, read when the command is built
            ' rather than when it runs.
            sql.Append("Fecha_Eliminacion = " & Database.item("DBCentral").QueryLiteral.FromDateTime(Now))
            ' Agregar los campos de auditoria que se hayan informado

            sql.Append(sSqlString)

            sql.Append("WHERE id_expediente = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(" And id_documento = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            dbCmd = Database.item("DBCentral").NewCommand(sql.ToString)


        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepciòn
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sql = Nothing

        End Try
        Return dbCmd
    End Function

    Friend Function dbCmdDeleteFasesDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand


        Const cnMaxSqlStringLength As Integer = 153
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sql = New StringBuilder(cnMaxSqlStringLength)

            ' Uses the "DELETE table FROM table" form with the same table on both sides, so it
            ' deletes exactly the rows that match the WHERE clause.
            sql.Append("DELETE documentos_Fases_Edificacion ")
            sql.Append("FROM documentos_Fases_Edificacion ")
            sql.Append(" WHERE id_expediente = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(" And id_documento = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            dbCmd = Database.item("DBCentral").NewCommand(sql.ToString)


        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepciòn
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sql = Nothing

        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' Deletes the surface rows of every structure that belongs to the document, through the same
    ''' subquery as the file-link delete. It also has to run before the estructura_documental rows
    ''' are removed.
    ''' </summary>
    Friend Function dbCmdDeleteSuperficiesEstructuras(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand

        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sql = New StringBuilder(153)   '  =  17 + 63 + 42 + 31    '153
            sql.Append("DELETE ")
            sql.Append("FROM superficies_estructuras ")
            sql.Append("WHERE id_estructura In (")
            sql.Append("Select id_estructura ")
            sql.Append("from estructura_documental ")
            sql.Append("WHERE id_expediente = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(" And id_documento = ")
            sql.Append(Database.item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sql.Append(") ")

            dbCmd = Database.item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            ' Liberar los recursos usados por el comando actual
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Guardar el error producido y mandar excepciòn
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sql = Nothing

        End Try
        Return dbCmd
    End Function


    ' iSignoIds =  0 Actuales
    '             -1 Anteriores
    Public Function dbCmdDeleteEstructuraDocumental(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        ' Two-argument form: SQL Server uses the helper that takes only the two ids, and any other
        ' provider uses the other helper with 0 as the sign.
        Try
            If Database.item("DBCentral").CurrentDBProvider = Generic.Databases.Database.SupportedDBProviders.SqlServer Then
                Return dbCmdDeleteEstructuraDocumentalSqlServer(iIdExpediente, iIdDocumento)
            Else
                Return dbCmdDeleteEstructuraDocumentalOleDb(iIdExpediente, iIdDocumento, 0)
            End If
        Catch ex As Exception
            ' Guardar el error producido y mandar excepciòn
            SaveErrorInLogFile(ex)
            ' A LogSavedException thrown by a helper is also caught here, so it is logged again
            ' and replaced by a new LogSavedException.
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Passes the structure type to both helpers so that only structures of that type are targeted.
    ''' The non-SQL Server path always receives 0 as the sign.
    ''' </summary>
    Public Function dbCmdDeleteEstructuraDocumental(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoEstructura As TiposEstructuras) As IDbCommand
        Try
            If Database.item("DBCentral").CurrentDBProvider = Generic.Databases.Database.SupportedDBProviders.SqlServer Then
                Return dbCmdDeleteEstructuraDocumentalSqlServer(iIdExpediente, iIdDocumento, iIdTipoEstructura)
            Else
                Return dbCmdDeleteEstructuraDocumentalOleDb(iIdExpediente, iIdDocumento, 0, iIdTipoEstructura)
            End If
        Catch ex As Exception
            ' Guardar el error producido y mandar excepciòn
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' iSignoIds reaches only the non-SQL Server helper; the SQL Server branch ignores it and
    ''' builds the same command as the two-argument form.
    ''' </summary>
    Public Function dbCmdDeleteEstructuraDocumental(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iSignoIds As Integer) As IDbCommand
        Try
            If Database.item("DBCentral").CurrentDBProvider = Generic.Databases.Database.SupportedDBProviders.SqlServer Then
                Return dbCmdDeleteEstructuraDocumentalSqlServer(iIdExpediente, iIdDocumento)
            Else
                Return dbCmdDeleteEstructuraDocumentalOleDb(iIdExpediente, iIdDocumento, iSignoIds)
            End If
        Catch ex As Exception
            ' Guardar el error producido y mandar excepciòn
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

End Module
