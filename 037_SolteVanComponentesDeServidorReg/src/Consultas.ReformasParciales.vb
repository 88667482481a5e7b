' Builds, but never runs, the SQL commands that read, insert, update and remove per-document rows
' for partial reforms, their installation entries, partially endorsed documentation, singular
' elements, work types and modification types. Most of them are keyed by an expediente and a
' document id. Every function assembles text in a StringBuilder, turns each value into a literal
' through the "DBCentral" database's QueryLiteral formatter, and passes the text to that
' database's NewCommand. The caller owns the returned IDbCommand and must execute and dispose it.
' All functions share one failure path: the error is written to the server log and a
' LogSavedException is thrown in its place. Option Strict Off lets a configuration string be
' compared with a number in dbCmdSelectDocumentoTiposModificaciones.
Option Strict Off
Option Explicit On

Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Data
Imports System.Text
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Web
Imports ZipForge
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Drawing
Imports Generic.Databases
Imports Generic.Log.Server
Partial Public Module Consultas
#Region "Trabajos_Superficies_Supervision_Tecnica"
    ''' <summary>
    ''' Marks the supervision-work surfaces of one document as deleted without removing them. The
    ''' rows keep existing with fecha_eliminacion set, and the user and time of the change are
    ''' recorded. The command is returned unexecuted, and the caller runs it as a non-query.
    ''' </summary>
    Friend Function dbCmdWebCeDeleteLogicoTrabajosSuperficies(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String) As IDbCommand
        Dim sbComandoSql As StringBuilder = Nothing
        Dim dbCommand As IDbCommand = Nothing
        Try
            sbComandoSql = New StringBuilder
            ' fecha_eliminacion takes the database server's getdate(), while
            ' ultima_modificacion_fecha below takes Now from the application machine. The two
            ' timestamps of one deletion therefore come from different clocks and can differ.
            sbComandoSql.Append("UPDATE  Trabajos_Superficies_Supervision_Tecnica SET fecha_eliminacion=getdate() ")
            ' The user name goes through FromString, so it reaches the SQL as a literal produced
            ' by the DBCentral formatter rather than as raw text.
            sbComandoSql.Append(", ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sbComandoSql.Append(", ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            ' Both keys are needed: together they restrict the change to the rows of this document
            ' within this expediente.
            sbComandoSql.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbComandoSql.Append(" And Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' Restricting the update to rows not yet deleted keeps the command repeatable. Running
            ' it twice leaves the first deletion's user and dates untouched, and a document with
            ' no live rows simply updates zero rows.
            sbComandoSql.Append(" And fecha_eliminacion is null ")
            'ejecutar Non Query.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)
        Catch ex As Exception
            ' On failure, any partly built command is discarded and the real exception is written
            ' to the server log. The caller receives a LogSavedException instead, so it never gets
            ' a half-built command and must look in the log for the cause.
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Runs on both the success and the failure path. Dropping the builder does not affect
            ' a command already created from its text.
            sbComandoSql = Nothing
        End Try

        ' The caller owns this command: it must execute it, as a non-query here, and dispose it
        ' afterwards.
        Return dbCommand
    End Function
#End Region

    ''' <summary>
    ''' Reads the modification-type flags recorded for one document of one expediente. The set of
    ''' columns returned depends on configuration, so code reading the result must not assume the
    ''' trace columns exist.
    ''' </summary>
    Friend Function dbCmdSelectDocumentoTiposModificaciones(ByVal iIdExpediente As Integer, _
                                                            ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCommand As IDbCommand = Nothing
        Dim sbComandoSql As StringBuilder = Nothing
        Try
            sbComandoSql = New StringBuilder

            sbComandoSql.Append("Select Id_Expediente,Id_Documento,Nuevo_Documento, Modificaciones, Afectan_Edificacion, No_Afectan_Edificacion, Documentacion_Adicional, Sustancial, Requerido_administracion ")

            ' The setting comes back as a string and is compared with the number 1, a conversion
            ' that Option Strict Off allows. When "ActivarTraza" is 1, the query also returns
            ' Id_Expediente_Modificado and Id_Documento_Modificado. With another numeric value,
            ' the result has only the nine base columns. A value that cannot be converted raises
            ' an error that ends in the common logging path.
            If ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                sbComandoSql.Append(", Id_Expediente_Modificado, Id_Documento_Modificado ")
            End If

            ' The leading space on the trace columns and the trailing space on the base list keep
            ' the optional clause from fusing with FROM.
            sbComandoSql.Append("FROM Documentos_Tipos_Modificaciones ")
            sbComandoSql.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbComandoSql.Append(" And Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            'ejecutar la consulta sql.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)

        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function

    ''' <summary>
    ''' Lists the partial-documentation types available in one language, with their name, percentage
    ''' and maximum. This is the only builder here keyed by language instead of by expediente and
    ''' document.
    ''' </summary>
    Friend Function dbCmdSelectTiposDocumentacionParcial(ByVal iIdIdioma As Integer) As IDbCommand
        Dim dbCommand As IDbCommand = Nothing
        Dim sbComandoSql As StringBuilder = Nothing
        Try
            sbComandoSql = New StringBuilder

            sbComandoSql.Append("Select tdp.Id_Documentacion_Parcial, Nombre, Porcentaje, Maximo ")
            sbComandoSql.Append("FROM Tipos_Documentacion_Parcial tdp ")
            ' The inner join keeps only types that have a translation row. Combined with the
            ' language filter below, a type with no row for iIdIdioma is left out of the result
            ' rather than returned with an empty name.
            sbComandoSql.Append("INNER JOIN Tipos_Documentacion_Parcial_Idiomas tdpi On tdp.Id_Documentacion_Parcial = tdpi.Id_Documentacion_Parcial ")
            sbComandoSql.Append("WHERE Id_Idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            ' Only types with no Fecha_Final are listed, so ended types drop out of this list even
            ' if documents still hold values for them.
            sbComandoSql.Append(" And Fecha_Final Is NULL ")

            'ejecutar la consulta sql.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)

        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function

    ''' <summary>
    ''' Reads the partial-documentation values stored for one document. Each value is joined with
    ''' its type's Porcentaje and Maximo, so a caller gets the stored Valor beside its type's limits
    ''' in one row.
    ''' </summary>
    Friend Function dbCmdSelectDocumentoDocumentacionParcialVisada(ByVal iIdExpediente As Integer, _
                                                                   ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCommand As IDbCommand = Nothing
        Dim sbComandoSql As StringBuilder = Nothing
        Try
            sbComandoSql = New StringBuilder

            sbComandoSql.Append("Select ddp.Id_Documentacion_Parcial, Valor, Porcentaje, Maximo  ")
            sbComandoSql.Append("FROM Documentos_Documentacion_Parcial_Visada ddp ")
            ' Unlike dbCmdSelectTiposDocumentacionParcial, this join does not filter on
            ' Fecha_Final, so values of ended types are still returned. A stored value whose type
            ' row is missing is dropped by the inner join.
            sbComandoSql.Append("INNER JOIN Tipos_Documentacion_Parcial tdp On tdp.Id_Documentacion_Parcial = ddp.Id_Documentacion_Parcial ")
            sbComandoSql.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbComandoSql.Append(" And Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            'ejecutar la consulta sql.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)

        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function

    ''' <summary>
    ''' Reads the partial-reform entries, id and Valor, of one document. There is no deletion-date
    ''' filter here. The shown code removes these rows physically, through
    ''' dbCmdDeleteDocumentosReformasParciales, rather than marking them.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosReformasParciales(ByVal iIdExpediente As Integer, _
                                                           ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCommand As IDbCommand = Nothing
        Dim sbComandoSql As StringBuilder = Nothing
        Try
            sbComandoSql = New StringBuilder
            sbComandoSql.Append("Select Id_Reforma_Parcial, Valor ")
            sbComandoSql.Append("FROM Documentos_Reformas_Parciales ")
            sbComandoSql.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbComandoSql.Append(" And Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            'ejecutar la consulta sql.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)
        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function




    ''' <summary>
    ''' Reads the installation entries of one document's partial reforms. Only
    ''' Id_Reforma_Parcial_Instalacion and Valor come back. The Id_Reforma_Parcial column that
    ''' dbCmdInsertarDocumentosReformasParcialesInstalaciones also writes is not part of the result.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosReformasParcialesInstalaciones(ByVal iIdExpediente As Integer, _
                                                           ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCommand As IDbCommand = Nothing
        Dim sbComandoSql As StringBuilder = Nothing
        Try
            sbComandoSql = New StringBuilder
            sbComandoSql.Append("Select Id_Reforma_Parcial_Instalacion, Valor ")
            sbComandoSql.Append("FROM Documentos_Reformas_Parciales_Instalaciones ")
            sbComandoSql.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbComandoSql.Append(" And Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            'ejecutar la consulta sql.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)
        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function
    ''' <summary>
    ''' Removes every work-type row of one document outright, without a deletion date. It is Public,
    ''' unlike the Friend builders around it, so code outside the assembly can call it.
    ''' </summary>
    Public Function dbCmdDeleteDocumentosTipoObra(ByVal iIdExpediente As Integer, _
                                                       ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbComandoSql As StringBuilder = Nothing
        Dim dbCommand As IDbCommand = Nothing
        Try
            ' 234 is only the builder's starting capacity. A longer statement still grows the
            ' builder, so the number limits nothing.
            sbComandoSql = New StringBuilder(234)
            sbComandoSql.Append("Delete ")
            sbComandoSql.Append(" FROM  Documentos_tipo_obra ")
            ' Appending "" adds nothing; the condition is built from the two key literals alone.
            sbComandoSql.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & "")
            sbComandoSql.Append(" And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & "")
            'ejecutar Non Query.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)
        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function

    ''' <summary>
    ''' Removes every modification-type row of one document, the same rows
    ''' dbCmdSelectDocumentoTiposModificaciones reads. Nothing here checks that rows exist; if there
    ''' are none, the executed command affects zero rows.
    ''' </summary>
    Public Function dbCmdDeleteDocumentosTiposModificaciones(ByVal iIdExpediente As Integer, _
                                                             ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbComandoSql As StringBuilder = Nothing
        Dim dbCommand As IDbCommand = Nothing
        Try
            sbComandoSql = New StringBuilder(234)
            sbComandoSql.Append("Delete ")
            sbComandoSql.Append(" FROM  Documentos_tipos_modificaciones ")
            sbComandoSql.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & "")
            sbComandoSql.Append(" And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & "")
            'ejecutar Non Query.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)
        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function

    ''' <summary>
    ''' Physically removes all partial-reform entries of the document. Rows in
    ''' Documentos_Reformas_Parciales_Instalaciones are not touched here;
    ''' dbCmdDeleteDocumentosReformasParcialesInstalaciones clears those. A caller that needs both
    ''' sets gone must run both commands.
    ''' </summary>
    Public Function dbCmdDeleteDocumentosReformasParciales(ByVal iIdExpediente As Integer, _
                                                           ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbComandoSql As StringBuilder = Nothing
        Dim dbCommand As IDbCommand = Nothing
        Try
            sbComandoSql = New StringBuilder(234)
            sbComandoSql.Append("Delete ")
            sbComandoSql.Append(" FROM  Documentos_Reformas_Parciales ")
            sbComandoSql.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & "")
            sbComandoSql.Append(" And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & "")
            'ejecutar Non Query.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)
        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function
    ''' <summary>
    ''' Clears the installation entries of the document's partial reforms. It matches only on
    ''' expediente and document, so the entries of every reform of that document are removed at
    ''' once.
    ''' </summary>
    Public Function dbCmdDeleteDocumentosReformasParcialesInstalaciones(ByVal iIdExpediente As Integer, _
                                                           ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbComandoSql As StringBuilder = Nothing
        Dim dbCommand As IDbCommand = Nothing
        Try
            sbComandoSql = New StringBuilder(234)
            sbComandoSql.Append("Delete ")
            sbComandoSql.Append(" FROM  Documentos_Reformas_Parciales_Instalaciones ")
            sbComandoSql.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & "")
            sbComandoSql.Append(" And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & "")
            'ejecutar Non Query.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)
        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function


    ''' <summary>
    ''' Removes all partially endorsed documentation values of one document. The type definitions in
    ''' Tipos_Documentacion_Parcial are not affected.
    ''' </summary>
    Public Function dbCmdDeleteDocumentosDocumentacionParcialVisada(ByVal iIdExpediente As Integer, _
                                                                    ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbComandoSql As StringBuilder = Nothing
        Dim dbCommand As IDbCommand = Nothing
        Try
            sbComandoSql = New StringBuilder(234)
            sbComandoSql.Append("Delete ")
            sbComandoSql.Append(" FROM  Documentos_Documentacion_Parcial_Visada ")
            sbComandoSql.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & "")
            sbComandoSql.Append(" And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & "")
            'ejecutar Non Query.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)
        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function

    ''' <summary>
    ''' Removes all singular-element values of one document.
    ''' dbCmdInsertarDocumentosElementosSingulares writes rows to this table. A caller that replaces
    ''' values by deleting and then inserting should run both in one transaction, so a failure
    ''' between them cannot leave the document empty.
    ''' </summary>
    Public Function dbCmdDeleteDocumentosElementosSingulares(ByVal iIdExpediente As Integer, _
                                                             ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbComandoSql As StringBuilder = Nothing
        Dim dbCommand As IDbCommand = Nothing
        Try
            sbComandoSql = New StringBuilder(234)
            sbComandoSql.Append("Delete ")
            sbComandoSql.Append(" FROM  Documentos_Elementos_Singulares ")
            sbComandoSql.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & "")
            sbComandoSql.Append(" And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & "")
            'ejecutar Non Query.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)
        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function


    ''' <summary>
    ''' Adds one partial-documentation value for a document. oAuditValues is used only when the
    ''' Audit helper reports audit columns. Otherwise it is ignored, and the row gets just the four
    ''' listed columns.
    ''' </summary>
    Friend Function dbCmdInsertarDocumentosDocumentacionParcial(ByVal iIdExpediente As Integer, _
                                                                ByVal iIdDocumento As Integer, _
                                                                ByVal iIdDocumentacionParcial As Integer, _
                                                                ByVal iValor As Integer, _
                                                                ByVal oAuditValues() As Object) As IDbCommand
        Dim dbCommand As IDbCommand = Nothing
        Dim sbComandoSql As StringBuilder = Nothing
        Try
            sbComandoSql = New StringBuilder

            Dim sAuditColumns As String = ""
            Dim sAuditValues As String = ""

            ' The audit column list is spliced in straight after Valor, and the audit values after
            ' the last value. Whatever the Audit helper returns must therefore carry its own
            ' leading separators, and its columns and values must be in the same order.
            ' oAuditValues must follow that order too.
            If Audit.IsAuditColumnsPresent = True Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            sbComandoSql.Append("INSERT INTO Documentos_Documentacion_Parcial_Visada (Id_Expediente,Id_Documento,Id_Documentacion_Parcial,Valor ")
            sbComandoSql.Append(sAuditColumns & " ) VALUES ")
            ' Values bind to columns by position: expediente, document, type, then Valor. For
            ' example, (10, 2, 3, 75) inserts Id_Expediente 10, Id_Documento 2,
            ' Id_Documentacion_Parcial 3 and Valor 75.
            sbComandoSql.Append("( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbComandoSql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbComandoSql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumentacionParcial))
            sbComandoSql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iValor))
            sbComandoSql.Append(sAuditValues & ")")

            'ejecutar Non Query.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)

        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function

    ''' <summary>
    ''' Changes the Valor of one stored partial-documentation value, found by expediente, document
    ''' and type. If no such row exists, the command affects zero rows and inserts nothing. New
    ''' values must go through dbCmdInsertarDocumentosDocumentacionParcial.
    ''' </summary>
    Friend Function dbCmdUpdateDocumentosDocumentacionParcial(ByVal iIdExpediente As Integer, _
                                                              ByVal iIdDocumento As Integer, _
                                                              ByVal iIdDocumentacionParcial As Integer, _
                                                              ByVal iValor As Integer, _
                                                              ByVal oAuditUpdate() As Object) As IDbCommand
        Dim dbCommand As IDbCommand = Nothing
        Dim sbComandoSql As StringBuilder = Nothing
        Try
            sbComandoSql = New StringBuilder

            Dim sAuditUpdate As String = ""

            ' An update needs only one audit string. GetSqlUpdateValuesStringForAuditColumns
            ' builds the extra assignments from oAuditUpdate, and they are placed right after the
            ' Valor assignment.
            If Audit.IsAuditColumnsPresent = True Then
                sAuditUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            sbComandoSql.Append("UPDATE Documentos_Documentacion_Parcial_Visada Set ")
            sbComandoSql.Append("Valor = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iValor))
            sbComandoSql.Append(sAuditUpdate)
            sbComandoSql.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbComandoSql.Append(" And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' The three-part key selects a single type's value. Without the type id, every
            ' partial-documentation value of the document would receive the same Valor.
            sbComandoSql.Append(" And id_documentacion_Parcial = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumentacionParcial))
            'ejecutar Non Query.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)

        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function


    ''' <summary>
    ''' Adds one partial-reform value for a document. Audit columns are added the same way as in
    ''' dbCmdInsertarDocumentosDocumentacionParcial, and values bind to columns by position.
    ''' </summary>
    Friend Function dbCmdInsertarDocumentosReformasParciales(ByVal iIdExpediente As Integer, _
                                                                ByVal iIdDocumento As Integer, _
                                                                ByVal iIdReformaParcial As Integer, _
                                                                ByVal iValor As Integer, _
                                                                ByVal oAuditValues() As Object) As IDbCommand
        Dim dbCommand As IDbCommand = Nothing
        Dim sbComandoSql As StringBuilder = Nothing
        Try
            sbComandoSql = New StringBuilder

            Dim sAuditColumns As String = ""
            Dim sAuditValues As String = ""

            If Audit.IsAuditColumnsPresent = True Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            sbComandoSql.Append("INSERT INTO Documentos_Reformas_Parciales (Id_Expediente,Id_Documento,Id_Reforma_Parcial,Valor ")
            sbComandoSql.Append(sAuditColumns & " ) VALUES ")
            sbComandoSql.Append("( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbComandoSql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbComandoSql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdReformaParcial))
            sbComandoSql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iValor))
            sbComandoSql.Append(sAuditValues & ")")

            'ejecutar Non Query.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)

        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function


    ''' <summary>
    ''' Adds one installation entry under a partial reform. Values bind to columns by position, not
    ''' by parameter name: iIdReformaParcialInstalacion fills Id_Reforma_Parcial and iIdInstalacion
    ''' fills Id_Reforma_Parcial_Instalacion. For example, the arguments (10, 2, 4, 7, 1, audit)
    ''' store reform 4, installation 7 and Valor 1.
    ''' </summary>
    Friend Function dbCmdInsertarDocumentosReformasParcialesInstalaciones(ByVal iIdExpediente As Integer, _
                                                            ByVal iIdDocumento As Integer, _
                                                            ByVal iIdReformaParcialInstalacion As Integer, _
                                                            ByVal iIdInstalacion As Integer, _
                                                            ByVal iValor As Integer, _
                                                            ByVal oAuditValues() As Object) As IDbCommand
        Dim dbCommand As IDbCommand = Nothing
        Dim sbComandoSql As StringBuilder = Nothing
        Try
            sbComandoSql = New StringBuilder

            Dim sAuditColumns As String = ""
            Dim sAuditValues As String = ""

            If Audit.IsAuditColumnsPresent = True Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' This is the only insert here with five key-and-value columns. Any change to its
            ' column list must be mirrored in the VALUES order below and in
            ' dbCmdUpdateDocumentosReformasParcialesInstalaciones, which finds rows by the same
            ' four keys.
            sbComandoSql.Append("INSERT INTO Documentos_Reformas_Parciales_Instalaciones (Id_Expediente,Id_Documento,Id_Reforma_Parcial,Id_Reforma_Parcial_Instalacion,Valor ")
            sbComandoSql.Append(sAuditColumns & " ) VALUES ")
            sbComandoSql.Append("( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbComandoSql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbComandoSql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdReformaParcialInstalacion))
            sbComandoSql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdInstalacion))
            sbComandoSql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iValor))
            sbComandoSql.Append(sAuditValues & ")")

            'ejecutar Non Query.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)

        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function
    ''' <summary>
    ''' Changes the Valor of one partial-reform entry, found by expediente, document and reform id.
    ''' If nothing matches, zero rows are affected and no row is created.
    ''' </summary>
    Friend Function dbCmdUpdateDocumentosReformasParciales(ByVal iIdExpediente As Integer, _
                                                              ByVal iIdDocumento As Integer, _
                                                              ByVal iIdReformaParcial As Integer, _
                                                              ByVal iValor As Integer, _
                                                              ByVal oAuditUpdate() As Object) As IDbCommand
        Dim dbCommand As IDbCommand = Nothing
        Dim sbComandoSql As StringBuilder = Nothing
        Try
            sbComandoSql = New StringBuilder

            Dim sAuditUpdate As String = ""

            If Audit.IsAuditColumnsPresent = True Then
                sAuditUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            sbComandoSql.Append("UPDATE Documentos_Reformas_Parciales Set ")
            sbComandoSql.Append("Valor = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iValor))
            sbComandoSql.Append(sAuditUpdate)
            sbComandoSql.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbComandoSql.Append(" And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbComandoSql.Append(" And id_Reforma_Parcial = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdReformaParcial))
            'ejecutar Non Query.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)

        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function

    ''' <summary>
    ''' Changes the Valor of one installation entry, found by all four keys: iIdReformaParcial
    ''' matches id_Reforma_Parcial and iIdInstalacion matches id_Reforma_Parcial_instalacion. For
    ''' example, (10, 2, 4, 7, 0, audit) sets Valor to 0 on reform 4, installation 7 of document 2
    ''' in expediente 10. The other installations of that reform are left as they are.
    ''' </summary>
    Friend Function dbCmdUpdateDocumentosReformasParcialesInstalaciones(ByVal iIdExpediente As Integer, _
                                                            ByVal iIdDocumento As Integer, _
                                                            ByVal iIdReformaParcial As Integer, _
                                                            ByVal iIdInstalacion As Integer, _
                                                            ByVal iValor As Integer, _
                                                            ByVal oAuditUpdate() As Object) As IDbCommand
        Dim dbCommand As IDbCommand = Nothing
        Dim sbComandoSql As StringBuilder = Nothing
        Try
            sbComandoSql = New StringBuilder

            Dim sAuditUpdate As String = ""

            If Audit.IsAuditColumnsPresent = True Then
                sAuditUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            sbComandoSql.Append("UPDATE Documentos_Reformas_Parciales_Instalaciones Set ")
            sbComandoSql.Append("Valor = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iValor))
            sbComandoSql.Append(sAuditUpdate)
            sbComandoSql.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbComandoSql.Append(" And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbComandoSql.Append(" And id_Reforma_Parcial = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdReformaParcial))
            sbComandoSql.Append(" And id_Reforma_Parcial_instalacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdInstalacion))
            'ejecutar Non Query.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)

        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function

    ''' <summary>
    ''' Adds one singular-element value for a document. dbCmdDeleteDocumentosElementosSingulares
    ''' removes these rows, matching on expediente and document only.
    ''' </summary>
    Friend Function dbCmdInsertarDocumentosElementosSingulares(ByVal iIdExpediente As Integer, _
                                                                ByVal iIdDocumento As Integer, _
                                                                ByVal iIdElementoSingular As Integer, _
                                                                ByVal iValor As Integer, _
                                                                ByVal oAuditValues() As Object) As IDbCommand
        Dim dbCommand As IDbCommand = Nothing
        Dim sbComandoSql As StringBuilder = Nothing
        Try
            sbComandoSql = New StringBuilder

            Dim sAuditColumns As String = ""
            Dim sAuditValues As String = ""

            If Audit.IsAuditColumnsPresent = True Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            sbComandoSql.Append("INSERT INTO Documentos_Elementos_Singulares (Id_Expediente,Id_Documento,Id_Elemento_Singular,Valor ")
            sbComandoSql.Append(sAuditColumns & " ) VALUES ")
            sbComandoSql.Append("( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbComandoSql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbComandoSql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoSingular))
            sbComandoSql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iValor))
            ' sAuditValues is empty when audit columns are absent, so the parenthesis closes right
            ' after the Valor literal and the column and value counts still agree.
            sbComandoSql.Append(sAuditValues & ")")

            'ejecutar Non Query.
            dbCommand = Database.Item("DBCentral").NewCommand(sbComandoSql.ToString)

        Catch ex As Exception
            If dbCommand IsNot Nothing Then dbCommand.Dispose()
            dbCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbComandoSql = Nothing
        End Try
        Return dbCommand
    End Function

End Module
