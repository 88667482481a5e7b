' Builds, without executing, the IDbCommand objects that read, delete and update rows tied to an
' expediente and document in the DBCentral database. These cover document structure entries,
' per-person percentages, signature lookups, document attributes and workflow process rows. Every
' function follows the same path: it appends SQL text to a StringBuilder, formats most values
' through the DBCentral QueryLiteral helpers (a few workflow ids are concatenated as plain
' integers), and passes the finished text to NewCommand. Nothing here runs the statement, so the
' caller executes the returned command and is responsible for disposing it. On any failure the
' exception is written to the server log and callers receive a LogSavedException. Where audit
' columns are enabled, the Audit helpers supply extra column names, values or assignments that are
' spliced into the statement text.
Imports Generic.Databases
Imports Generic.Log
Imports System.Text
Imports System.Linq
Imports SolteVan.ComponentesDeServidor.Seguridad

Partial Public Module Consultas
#Region "Estructura_Documental"

    ''' <param name="iSignoids"> = 0, elimnar sin tener en cuenta el signo del id_estructura
    ''' >0, elimnar los id_estructura>0
    ''' <0, elimnar los id_estructura<0 </param>
    Friend Function dbCmdDeleteEstructuraDocumentalOleDb(ByVal iIdExpediente As Integer, _
                                                         ByVal iIdDocumento As Integer,
                                                         ByVal iSignoids As Integer) As IDbCommand
        ' Removes the document's structure rows by id: the outer DELETE matches id_Estructura
        ' against a subquery on the same table, filtered by expediente and document. Only the sign
        ' of iSignoids matters. With iSignoids = 3 only id_estructura > 0 qualifies, in descending
        ' order. With iSignoids = -1 only id_estructura < 0 qualifies, in ascending order. With 0
        ' no sign filter is added, so rows with positive and negative ids are both removed.
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing
        Try
            oBuilder = New StringBuilder(153)
            oBuilder.Append("DELETE FROM estructura_documental WHERE id_Estructura In ( ")
            oBuilder.Append("Select  id_Estructura FROM estructura_documental ")
            oBuilder.Append("WHERE id_expediente = ")
            ' Each value formatted through QueryLiteral uses the DBCentral connection's own
            ' helper; the remaining text is fixed SQL, so spacing between appended pieces comes
            ' only from the literal strings.
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oBuilder.Append(" And id_documento = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' Each branch closes the IN subquery's parenthesis itself, so any new branch must also
            ' append the closing ')' or the statement is left unbalanced.
            If iSignoids > 0 Then
                oBuilder.Append(" And id_estructura > 0 ")
                oBuilder.Append(" Order By Id_Estructura DESC) ")
            ElseIf iSignoids < 0 Then
                oBuilder.Append(" And id_estructura < 0 ")
                oBuilder.Append(" Order By Id_Estructura ) ")
            Else
                oBuilder.Append(" Order By Id_Estructura DESC ) ")
            End If
            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)


        Catch exception As Exception
            ' oCommand can be non-Nothing here only if the exception came after NewCommand
            ' returned; the guard disposes such a command before the error is reported.
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            ' The original exception is logged with its details and then replaced, so callers
            ' receive only a LogSavedException and never the original exception object.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            ' Finally runs on both the normal and the error path; setting the builder to Nothing
            ' only drops the local reference.
            oBuilder = Nothing
        End Try
        Return oCommand
    End Function

    ''' <param name="iSignoids"> = 0, elimnar sin tener en cuenta el signo del id_estructura
    ''' >0, elimnar los id_estructura>0
    ''' <0, elimnar los id_estructura<0 </param>
    Friend Function dbCmdDeleteEstructuraDocumentalOleDb(ByVal iIdExpediente As Integer, _
                                                         ByVal iIdDocumento As Integer,
                                                         ByVal iSignoids As Integer,
                                                         ByVal iIdTipoEstructura As TiposEstructuras) As IDbCommand
        ' Unlike the overload without a type, this deletes directly instead of through an IN
        ' subquery, and every branch also restricts to iIdTipoEstructura. For example, iSignoids =
        ' 2 removes only positive-id rows of that type. iSignoids = 0 removes that type's rows of
        ' either sign and appends no ordering clause.
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing
        Try
            oBuilder = New StringBuilder(153)
            oBuilder.Append("DELETE FROM estructura_documental  ")
            oBuilder.Append("WHERE id_expediente = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oBuilder.Append(" And id_documento = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            If iSignoids > 0 Then
                oBuilder.Append(" And id_estructura > 0 ")
                oBuilder.Append(" And id_tipo_estructura = ")
                ' The TiposEstructuras value is passed to FromNumber, so the column is compared
                ' with the enumeration's numeric value.
                oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoEstructura))
                oBuilder.Append(" Order By Id_Estructura DESC ")
            ElseIf iSignoids < 0 Then
                oBuilder.Append(" And id_estructura < 0 ")
                oBuilder.Append(" And id_tipo_estructura = ")
                oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoEstructura))
                oBuilder.Append(" Order By Id_Estructura  ")
            Else
                oBuilder.Append(" And id_tipo_estructura = ")
                oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoEstructura))
            End If
            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)


        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand
    End Function

    ''' <summary>
    ''' Returns all columns of the document's structure rows, using the same iSignoids convention as
    ''' the delete builders. A positive value gives only positive ids, highest first, and a negative
    ''' value gives only negative ids, lowest first. Zero gives every row with no ORDER BY, so the
    ''' row order is whatever the database returns.
    ''' </summary>
    Friend Function dbCmdSelectEstructuraDocumental(ByVal iIdExpediente As Integer, _
                                                    ByVal iIdDocumento As Integer, _
                                                    ByVal iSignoids As Integer) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing
        Try
            oBuilder = New StringBuilder(153)
            oBuilder.Append("Select * FROM estructura_documental  ")
            oBuilder.Append("WHERE id_expediente = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oBuilder.Append(" And id_documento = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            If iSignoids > 0 Then
                oBuilder.Append(" And id_estructura > 0 ")
                oBuilder.Append(" Order By Id_Estructura DESC ")
            ElseIf iSignoids < 0 Then
                oBuilder.Append(" And id_estructura < 0 ")
                oBuilder.Append(" Order By Id_Estructura  ")
            End If
            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)
        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand
    End Function

    ''' <summary>
    ''' SQL Server counterpart of the delete without a type; unlike the OleDb version it takes no
    ''' sign argument, so ids of both signs qualify.
    ''' </summary>
    Friend Function dbCmdDeleteEstructuraDocumentalSqlServer(ByVal iIdExpediente As Integer, _
                                                         ByVal iIdDocumento As Integer) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing
        Try
            oBuilder = New StringBuilder(153)
            oBuilder.Append("DELETE FROM estructura_documental WHERE id_Estructura In (")
            ' TOP 1000 with ORDER BY id_Estructura DESC makes the subquery pick at most the 1000
            ' highest ids of the document. With 2500 matching rows, one execution removes 1000 and
            ' leaves 1500; with 40 rows it removes all 40.
            oBuilder.Append("Select TOP 1000 id_Estructura FROM estructura_documental  ")
            oBuilder.Append("WHERE id_expediente = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oBuilder.Append(" And id_documento = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oBuilder.Append(" ORDER BY id_Estructura DESC) ")
            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand

    End Function

    ''' <summary>
    ''' Removes every structure row of the given type for the document in one statement, with no
    ''' sign filter, ordering or row limit. This gives the same WHERE clause as the iSignoids = 0
    ''' case of the OleDb overload with a type.
    ''' </summary>
    Friend Function dbCmdDeleteEstructuraDocumentalSqlServer(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdDocumento As Integer, _
                                                        ByVal iIdTipoEstructura As TiposEstructuras) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing
        Try
            oBuilder = New StringBuilder(153)
            oBuilder.Append("DELETE FROM estructura_documental ")
            oBuilder.Append("WHERE id_expediente = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oBuilder.Append(" And id_documento = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oBuilder.Append(" And id_tipo_estructura = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoEstructura))
            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand

    End Function

    ''' <summary>
    ''' Deletes a single structure row by its id_estructura, whatever document it belongs to; if no
    ''' row has that id, the statement affects nothing.
    ''' </summary>
    Friend Function dbCmdDeleteEstructuraDocumental(ByVal iIdEstructura As Integer) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing

        Try

            oBuilder = New StringBuilder(153)
            oBuilder.Append("DELETE   ")
            oBuilder.Append(" FROM estructura_documental")
            oBuilder.Append(" WHERE id_estructura = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura))

            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand
    End Function
#End Region

#Region "Encargante del documento"
    ''' <summary>
    ''' Selects id_encargante from each documentos_encargantes row linked to the document; the
    ''' result is a single-column set, empty when the document has none.
    ''' </summary>
    Friend Function dbCmdSelectIdsEncargantes(ByVal iIdExpediente As Integer, _
                                             ByVal iIdDocumento As Integer) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing

        Try

            oBuilder = New StringBuilder(153)
            oBuilder.Append("Select id_encargante ")
            oBuilder.Append("FROM documentos_encargantes ")
            oBuilder.Append("WHERE id_expediente = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oBuilder.Append("And id_documento = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oBuilder.Append(" ")
            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand

    End Function

    ''' <summary>
    ''' Sets Porcentaje for one colegiado on one document. sAuditUpdate is inserted verbatim between
    ''' the Porcentaje assignment and WHERE, so it must be empty or hold extra assignments that
    ''' begin with a comma. It must also end in whitespace, because WHERE is appended straight after
    ''' it.
    ''' </summary>
    Friend Function dbCmdUpdatePorcentajeColegiado(ByVal iIdExpediente As Integer, _
                                                  ByVal iIdDocumento As Integer, _
                                                  ByVal iIdColegiado As Integer, _
                                                  ByVal fPorcentaje As Single, _
                                                  ByVal sAuditUpdate As String) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing

        Try

            oBuilder = New StringBuilder(153)
            oBuilder.Append("UPDATE documentos_colegiados Set ")
            ' fPorcentaje is a Single formatted by FromNumber; the trailing space keeps WHERE
            ' apart from the value when sAuditUpdate is empty.
            oBuilder.Append(" Porcentaje = " & Database.Item("DBCentral").QueryLiteral.FromNumber(fPorcentaje) & " ")
            oBuilder.Append(sAuditUpdate)
            oBuilder.Append("WHERE id_expediente = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oBuilder.Append(" And id_documento = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oBuilder.Append(" And id_colegiado = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            oBuilder.Append(" ")
            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand

    End Function

    ''' <summary>
    ''' Same percentage update as for colegiados, applied to documentos_encargantes and keyed on
    ''' id_encargante; sAuditUpdate follows the same placement and spacing rule.
    ''' </summary>
    Friend Function dbCmdUpdatePorcentajeEncargante(ByVal iIdExpediente As Integer, _
                                                  ByVal iIdDocumento As Integer, _
                                                  ByVal iIdEncargante As Integer, _
                                                  ByVal fPorcentaje As Single, _
                                                  ByVal sAuditUpdate As String) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing

        Try

            oBuilder = New StringBuilder(153)
            oBuilder.Append("UPDATE documentos_encargantes Set ")
            oBuilder.Append(" Porcentaje = " & Database.Item("DBCentral").QueryLiteral.FromNumber(fPorcentaje) & " ")
            oBuilder.Append(sAuditUpdate)
            oBuilder.Append("WHERE id_expediente = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oBuilder.Append("And id_documento = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oBuilder.Append("And id_encargante = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEncargante))
            oBuilder.Append(" ")
            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand

    End Function

    ''' <summary>
    ''' Same update for documentos_profesionales, keyed on id_profesional. The three percentage
    ''' statements differ only in table and key column, so a change to one usually needs mirroring
    ''' in the other two.
    ''' </summary>
    Friend Function dbCmdUpdatePorcentajeProfesional(ByVal iIdExpediente As Integer, _
                                                ByVal iIdDocumento As Integer, _
                                                ByVal iIdProfesional As Integer, _
                                                ByVal fPorcentaje As Single, _
                                                ByVal sAuditUpdate As String) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing

        Try

            oBuilder = New StringBuilder(153)
            oBuilder.Append("UPDATE documentos_profesionales Set ")
            oBuilder.Append(" Porcentaje = " & Database.Item("DBCentral").QueryLiteral.FromNumber(fPorcentaje) & " ")
            oBuilder.Append(sAuditUpdate)
            oBuilder.Append("WHERE id_expediente = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oBuilder.Append("And id_documento = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oBuilder.Append("And id_profesional = ")
            oBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdProfesional))
            oBuilder.Append(" ")
            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand

    End Function

#End Region


#Region "Firmas"
    ''' <summary>
    ''' Reads the id_elemento_firmado stored on the document row. This is the key that links a
    ''' document to its rows in instancias_firmas, as the join in the next function uses it.
    ''' </summary>
    Friend Function dbCmdSelectIdElementoFirmadoDocumento(ByVal iIdExpediente As Integer, _
                                                      ByVal iIdDocumento As Integer) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing

        Try

            oBuilder = New StringBuilder(234)
            oBuilder.Append("Select id_elemento_firmado ")
            oBuilder.Append("FROM documentos ")
            oBuilder.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            oBuilder.Append("And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")

            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand

    End Function

    ''' <summary>
    ''' Returns the document keys with the signed element and certificate only when the document's
    ''' signed element has an instance made with iIdCertificado. The inner join drops documents
    ''' without a matching instance, so an empty result means no such signature. Each condition sits
    ''' in its own parentheses, opened and closed by the appended ') And (' pieces.
    ''' </summary>
    Public Function dbCmdSelectDatosFirmaDocumentoConCertificado(ByVal iIdExpediente As Integer, _
                                                      ByVal iIdDocumento As Integer, _
                                                      ByVal iIdCertificado As Integer) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing

        Try

            oBuilder = New StringBuilder(577)
            oBuilder.Append("Select documentos.id_expediente , documentos.id_documento , instancias_firmas.id_elemento_firmado ")
            oBuilder.Append(", instancias_firmas.id_certificado ")
            oBuilder.Append("FROM documentos ")
            oBuilder.Append("INNER JOIN instancias_firmas On documentos.id_elemento_firmado = instancias_firmas.id_elemento_firmado ")
            oBuilder.Append("WHERE ( documentos.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            oBuilder.Append(") And ( documentos.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            oBuilder.Append(") And ( instancias_firmas.id_certificado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCertificado) & " ")
            oBuilder.Append(") ")

            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand

    End Function



#End Region

#Region "Atributos de los documentos"
    ''' <summary>
    ''' Inserts one attribute value for a document. When audit columns are present, their names go
    ''' into the column list after Valor and their values go after the Valor literal, so the two
    ''' Audit strings must match in count and order. Otherwise both stay empty, and exactly four
    ''' columns and four values are written.
    ''' </summary>
    Public Function dbCmdInsertAtributosDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                  ByVal iIdAtributo As Integer, ByVal sValor As String, _
                                                  ByVal oAuditValues() As Object) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing
        Try

            Dim sInsertInto As String = ""
            Dim sValues As String = ""
            If Audit.IsAuditColumnsPresent Then
                sInsertInto = Audit.GetSqlInsertIntoStringForAuditColumns
                sValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            oBuilder = New StringBuilder(206)
            ' sInsertInto follows Valor with no separator and sValues follows the Valor literal
            ' after only a space, so each audit string has to start with its own comma.
            oBuilder.Append("Insert into Documentos_Atributos (Id_Expediente,Id_Documento,id_Atributo,Valor " & sInsertInto & " ) ")
            oBuilder.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & ", " &
                              Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & ", " &
                              Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAtributo) & ", " &
                              Database.Item("DBCentral").QueryLiteral.FromString(sValor))
            oBuilder.Append(" " & sValues)
            oBuilder.Append(" ) ")

            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand

    End Function

    ''' <summary>
    ''' Changes the Valor of an existing attribute row identified by expediente, document and
    ''' attribute. If no such row exists the update affects nothing and creates no row; new
    ''' attributes go through the insert above.
    ''' </summary>
    Public Function dbCmdUpdateAtributosDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer,
                                                  ByVal iIdAtributo As Integer, ByVal sValor As String, _
                                                  ByVal oAuditValues() As Object) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing
        Try

            Dim sAuditUpdate As String = ""
            If Audit.IsAuditColumnsPresent Then
                ' Here the audit assignments are built from oAuditValues, unlike the percentage
                ' updates, which receive them ready-made. They are placed between the Valor
                ' assignment and WHERE.
                sAuditUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            oBuilder = New StringBuilder(106)
            oBuilder.Append("UPDATE Documentos_Atributos ")
            oBuilder.Append("Set Valor = " & Database.Item("DBCentral").QueryLiteral.FromString(sValor))
            oBuilder.Append(" " & sAuditUpdate)
            oBuilder.Append(" ")
            oBuilder.Append(" WHERE Id_Expediente= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oBuilder.Append(" And id_documento= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oBuilder.Append(" And id_Atributo= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAtributo))

            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand
    End Function

    ''' <summary>
    ''' Deletes every attribute row of the document, whatever its attribute id; when the document
    ''' has none, it removes nothing.
    ''' </summary>
    Public Function dbCmdDeleteAtributosDocumento(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing
        Try
            oBuilder = New StringBuilder(106)
            oBuilder.Append("DELETE FROM Documentos_Atributos ")
            oBuilder.Append(" WHERE Id_Expediente= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oBuilder.Append(" And id_documento= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand
    End Function
#End Region

#Region "Workflow"

    ''' <summary>
    ''' Deletes the document state rows recorded for one workflow object, matched on
    ''' id_objeto_unico_workflow rather than on an expediente or document.
    ''' </summary>
    Friend Function dbcmddeleteEstadosIdObjetoWorkflow(ByVal iIdObjetoWorkflow As Integer) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing
        Try

            oBuilder = New StringBuilder(106)
            oBuilder.Append("DELETE ")
            oBuilder.Append("FROM Estados_Documentos ")
            oBuilder.Append("where id_objeto_unico_workflow = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoWorkflow))

            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand
    End Function

    ''' <summary>
    ''' Deletes the object's rows in WORKFLOW_Procesos_Objetos, the table that
    ''' dbCmdInsertObjetoProceso fills and dbCmdUpdateFechaFinalProceso closes.
    ''' </summary>
    Friend Function dbcmddeleteWorkflowProcesosObjetos(ByVal iIdObjetoWorkflow As Integer) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing
        Try

            oBuilder = New StringBuilder(106)
            oBuilder.Append("DELETE ")
            oBuilder.Append("FROM WORKFLOW_Procesos_Objetos ")
            oBuilder.Append("where Id_Objeto = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoWorkflow))

            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand
    End Function


    ''' <summary>
    ''' Deletes the same object's rows from WORKFLOW_Procesos_Objetos_Historico. This and the
    ''' previous delete are separate commands, so clearing an object from both tables takes both.
    ''' </summary>
    Friend Function dbcmddeleteWorkflowProcesosObjetosHistorico(ByVal iIdObjetoWorkflow As Integer) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing
        Try

            oBuilder = New StringBuilder(106)
            oBuilder.Append("DELETE ")
            oBuilder.Append("FROM WORKFLOW_Procesos_Objetos_Historico ")
            oBuilder.Append("where Id_Objeto = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoWorkflow))

            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception)
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand
    End Function

    ''' <summary>
    ''' Opens a process entry for a workflow object. Fecha_Inicial is set to the current time,
    ''' Fecha_Final to null, which marks the entry as open, and Procesar to 1. When audit columns
    ''' are present, their names and values are appended, and each list needs its own leading comma.
    ''' </summary>
    Friend Function dbCmdInsertObjetoProceso(ByVal iIdObject As Integer, _
                                              ByVal iIdProcess As Integer, _
                                     ByVal oAuditValues() As Object) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing
        Try
            Dim sInsertInto As String = ""
            Dim sValues As String = ""
            If Audit.IsAuditColumnsPresent Then
                sInsertInto = Audit.GetSqlInsertIntoStringForAuditColumns
                sValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            'Se crea el proceso

            oBuilder = New StringBuilder(35)
            oBuilder.Append("INSERT INTO WORKFLOW_Procesos_Objetos (ID_objeto, ID_proceso,Fecha_Inicial,Fecha_Final,Procesar ")
            oBuilder.Append(sInsertInto)
            ' iIdObject is concatenated as its integer text instead of going through FromNumber;
            ' iIdProcess does use the helper.
            oBuilder.Append(" ) VALUES (" & iIdObject)
            ' Date.Now is read when the command is built, so the stored Fecha_Inicial is the build
            ' time even if the command is executed later.
            oBuilder.Append(" , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdProcess) & ", " &
                                          Database.Item("DBCentral").QueryLiteral.FromDateTime(Date.Now) & ",null,1")
            oBuilder.Append(sValues & ")")

            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch logException As LogSavedException
            ' A LogSavedException raised inside the block is passed on as it is, instead of being
            ' logged again and wrapped. Any other exception is logged with the process id and
            ' object id as extra context.
            Throw logException
        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception, CStr(iIdProcess), CStr(iIdObject))
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand
    End Function

    ''' <summary>
    ''' Closes a process entry for an object by setting Fecha_Final to the current time. The
    ''' FECHA_FINAL Is NULL condition limits it to open entries. After dbCmdInsertObjetoProceso
    ''' opens one, a first execution closes it and a second changes no rows, leaving the recorded
    ''' end time as it was.
    ''' </summary>
    Public Function dbCmdUpdateFechaFinalProceso(ByVal iObjectId As Integer, ByVal iProcessId As Integer, ByVal oAuditValues() As Object) As IDbCommand
        Dim oBuilder As StringBuilder
        Dim oCommand As IDbCommand = Nothing
        Try
            Dim sUpdate As String = ""
            If Audit.IsAuditColumnsPresent Then
                sUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            oBuilder = New StringBuilder(35)
            oBuilder.Append(" UPDATE WORKFLOW_Procesos_Objetos Set " &
                            "Fecha_Final = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Date.Now))
            oBuilder.Append(" " & sUpdate)
            oBuilder.Append(" ")
            ' Both ids are concatenated as integer text rather than formatted through
            ' QueryLiteral.
            oBuilder.Append(" Where ID_Proceso = " & iProcessId)
            oBuilder.Append(" And ID_OBJETO = " & iObjectId & " ")
            oBuilder.Append(" And FECHA_FINAL Is NULL ")
            oCommand = Database.Item("DBCentral").NewCommand(oBuilder.ToString)

        Catch logException As LogSavedException
            ' An already-logged exception passes through untouched, as in the insert.
            Throw logException
        Catch exception As Exception
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            ' The object id is logged first and the process id second, the reverse of the order
            ' used in dbCmdInsertObjetoProceso.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exception, CStr(iObjectId), CStr(iProcessId))
            Throw New LogSavedException
        Finally
            oBuilder = Nothing
        End Try
        Return oCommand
    End Function

#End Region

End Module
