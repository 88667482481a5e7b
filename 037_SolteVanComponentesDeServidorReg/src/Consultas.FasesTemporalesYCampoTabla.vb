' Builds SQL command objects for the "DBCentral" database. The commands delete the versions,
' actions and temporal phases tied to a document; insert structure rows, copied file links and
' retention-history rows; repoint action rows to a new delivery; and read or write one named
' column of Documentos or Libro_Ordenes. Each function builds the statement text in a
' StringBuilder, passing numbers, strings and dates through the database's QueryLiteral formatter,
' then asks Database.Item("DBCentral") for a command. None of them executes it, so the caller runs
' and disposes the returned IDbCommand. Most delete builders come in OleDb and SQL Server pairs
' that differ only in the delete keyword form, and on any exception each function logs the error
' and throws a LogSavedException in its place.
#Region "Imports"

Imports System.Text
Imports Generic.Databases
Imports Generic.WorkFlow
Imports System.Web.UI.WebControls
Imports Generic.Log.Server
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Security.Cryptography
Imports SolteVan.ComponentesDeServidor.Contabilidad

#End Region

Partial Public Module Consultas

#Region "Capa de Acceso a Datos"

#Region "Select"

#Region "Delete"
    ''' <summary>
    ''' Devuelve el comando para eliminar las versiones de la estructura documental de un documento (SQL Server).
    ''' </summary>
    Friend Function dbCmdDeleteVersionesEstructurasDeDocumentoSqlServer(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.IDbCommand

        ' Both locals are declared outside the Try so that the Catch and Finally blocks can still
        ' reach them.
        Dim sb As StringBuilder
        Dim dbCmd As System.Data.IDbCommand

        Try
            sb = New StringBuilder
            ' In SQL Server's DELETE ... FROM form, rows are removed only from the table named
            ' after delete, and the join to estructura_documental serves only to pick which rows
            ' go.
            sb.Append(" delete Tp_Versiones_Estructura_Documental ")
            sb.Append("  FROM ( estructura_documental INNER JOIN Tp_Versiones_Estructura_Documental ON estructura_documental.id_estructura = Tp_Versiones_Estructura_Documental.id_estructura ) ")
            ' The filter columns are unqualified, so each must exist in only one of the joined
            ' tables or the server rejects the statement as ambiguous. FromNumber turns the
            ' integer into the database's literal form.
            sb.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' NewCommand only creates the command from the text; nothing runs until the caller
            ' executes it.
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            ' If a command object already exists when the failure happens, it is disposed here so
            ' that the caller gets an exception rather than a half-built command.
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            ' The original exception goes only to the log file. The new LogSavedException is
            ' created with no arguments, so callers cannot read the original cause from it.
            Throw New Generic.Log.LogSavedException

        Finally
            ' Runs on both the success and the failure path, and drops the reference to the
            ' builder.
            sb = Nothing

        End Try

        ' Reached only when the Try block completed, so the returned command always holds the full
        ' statement.
        Return dbCmd

    End Function

    ''' <summary>
    ''' Devuelve el comando para eliminar las acciones de la estructura documental de un documento (OleDb).
    ''' </summary>
    Friend Function dbCmdDeleteAccionesEstructuraDocumentalDeDocumentoOleDb(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As System.Data.IDbCommand

        Try
            sb = New StringBuilder
            ' This is the OleDb/Jet twin of the SQL Server action delete, written with "delete
            ' Table.*". Its join and filter must stay identical to the SQL Server version so that
            ' both providers remove the same rows.
            sb.Append(" delete Tp_Acciones_Estructura_Documental.* ")
            sb.Append("  FROM ( estructura_documental INNER JOIN Tp_Acciones_Estructura_Documental ON estructura_documental.id_estructura = Tp_Acciones_Estructura_Documental.id_estructura ) ")
            sb.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Devuelve el comando para eliminar las acciones de la estructura documental de un documento (SQL Server).
    ''' </summary>
    Friend Function dbCmdDeleteAccionesEstructuraDocumentalDeDocumentoSqlServer(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As System.Data.IDbCommand

        Try
            sb = New StringBuilder
            ' This is the SQL Server form of the action delete, and it must be kept in step with
            ' the OleDb twin above.
            sb.Append(" delete Tp_Acciones_Estructura_Documental ")
            sb.Append("  FROM ( estructura_documental INNER JOIN Tp_Acciones_Estructura_Documental ON estructura_documental.id_estructura = Tp_Acciones_Estructura_Documental.id_estructura ) ")
            sb.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Devuelve el comando para eliminar las fases temporales de un documento (SQL Server).
    ''' </summary>
    Friend Function dbCmdDeleteFasesTemporalesDeDocumentoSqlServer(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As System.Data.IDbCommand

        Try
            sb = New StringBuilder
            ' Tp_Fases rows are found only through the link table Tp_Fases_Estructura_Documental,
            ' joined to the structure on Id_Estructura_Padre. This delete must therefore run
            ' before the link rows are deleted; if the order were reversed, the join would match
            ' nothing and the phases would remain.
            sb.Append(" delete Tp_fases ")
            sb.Append(" FROM  (Tp_Fases INNER JOIN Tp_Fases_Estructura_Documental ON Tp_Fases.Id_Fase = Tp_Fases_Estructura_Documental.Id_Fase) INNER JOIN Estructura_Documental ON Tp_Fases_Estructura_Documental.Id_Estructura_Padre = Estructura_Documental.Id_Estructura ")
            sb.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Devuelve el comando para eliminar las fases temporales de un documento (OleDb).
    ''' </summary>
    Friend Function dbCmdDeleteFasesTemporalesDeDocumentoOleDb(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As System.Data.IDbCommand

        Try
            sb = New StringBuilder
            ' This is the OleDb twin of the Tp_Fases delete, with the same three-table join. The
            ' same ordering rule applies: run it before the link rows are removed.
            sb.Append(" delete Tp_fases.* ")
            sb.Append(" FROM  (Tp_Fases INNER JOIN Tp_Fases_Estructura_Documental ON Tp_Fases.Id_Fase = Tp_Fases_Estructura_Documental.Id_Fase) INNER JOIN Estructura_Documental ON Tp_Fases_Estructura_Documental.Id_Estructura_Padre = Estructura_Documental.Id_Estructura ")
            sb.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Devuelve el comando para eliminar las fases temporales de la estructura documental de un documento (OleDb).
    ''' </summary>
    Friend Function dbCmdDeleteFasesTemporalesEstructuraDocumentalDeDocumentoOleDb(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As System.Data.IDbCommand

        Try
            sb = New StringBuilder
            ' Removes the phase link rows whose parent structure belongs to the document. The
            ' Tp_Fases delete locates its rows through these links, so this statement has to run
            ' after that one.
            sb.Append(" delete Tp_fases_Estructura_Documental.* ")
            sb.Append("  FROM ( estructura_documental INNER JOIN Tp_fases_Estructura_Documental ON estructura_documental.id_estructura = Tp_fases_Estructura_Documental.id_estructura_padre ) ")
            sb.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Devuelve el comando para eliminar las fases temporales de la estructura documental de un documento (SQL Server).
    ''' </summary>
    Friend Function dbCmdDeleteFasesTemporalesEstructuraDocumentalDeDocumentoSqlServer(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As System.Data.IDbCommand

        Try
            sb = New StringBuilder
            ' This is the SQL Server form of the link delete, joined on id_estructura_padre just
            ' like the OleDb twin, and it must run after the Tp_Fases delete.
            sb.Append(" delete Tp_fases_Estructura_Documental ")
            sb.Append("  FROM ( estructura_documental INNER JOIN Tp_fases_Estructura_Documental ON estructura_documental.id_estructura = Tp_fases_Estructura_Documental.id_estructura_padre ) ")
            sb.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

        Return dbCmd

    End Function

#End Region

    ''' <summary>
    ''' Inserts one row into TP_Estructura_Documental_Histo_Retenciones that links four structure
    ''' ids. When the Audit helper reports audit columns, it fills their names and values from
    ''' oAuditValues.
    ''' </summary>
    Friend Function dbCmdInsertTpEstructuraDocumentalHistoRetencion(ByVal iIdEstructura As Integer, ByVal iIdEstructuraenNuevaEntrega As Integer, ByVal iIdEstructuraEntrega As Integer, ByVal iIdEstructuraNuevaEntrega As Integer, ByVal oAuditValues() As Object) As Data.IDbCommand
        Dim sb As StringBuilder
        Dim dbCmd As Data.IDbCommand

        Try
            sb = New StringBuilder
            ' The empty defaults keep the statement valid without audit columns: the column list
            ' then ends at Id_Estructura_Nueva_Entrega and the values end after the fourth
            ' literal.
            Dim sAuditInsertInto As String = ""
            Dim sAuditInsertValues As String = ""
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                ' Both audit strings are pasted in with no separating comma, so any separator has
                ' to come from the strings the Audit helper returns.
                sAuditInsertInto = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditInsertValues = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' This replaces the builder created above with one that starts at a capacity of 300
            ' characters; the capacity still grows if the statement is longer.
            sb = New StringBuilder(300)
            sb.Append("INSERT INTO TP_Estructura_Documental_Histo_Retenciones (Id_Estructura,  Id_Estructura_En_Nueva_Entrega, Id_Estructura_Entrega, Id_Estructura_Nueva_Entrega   " & sAuditInsertInto)
            ' The values follow the parameter order, which matches the column order:
            ' iIdEstructuraenNuevaEntrega goes into Id_Estructura_En_Nueva_Entrega, the second
            ' slot, and iIdEstructuraNuevaEntrega goes into the fourth.
            sb.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraenNuevaEntrega) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraEntrega) & " ")
            sb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraNuevaEntrega) & " ")
            sb.Append(" " & sAuditInsertValues)
            sb.Append(") ")

            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

        Return dbCmd

    End Function

#Region "Update"
    ''' <summary>
    ''' Genera el comando para actualizar id_estructura_nueva_entrega e id_estructura_en_nueva_entrega en TP_Acciones_Estructura_Documental
    ''' </summary>
    Friend Function dbCmdUpdateAccionesEstructuraDocumentalIdEstructuraEnNuevaEntrega(ByVal iIdEstructuraNuevaEntrega As Integer, ByVal iIdEstructura As Integer, ByVal iIdEstructuraEnNuevaEntrega As Integer, ByVal oAuditValues() As Object) As Data.IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As Data.IDbCommand

        Try
            sb = New StringBuilder
            ' The variable is set only when audit columns are present. Otherwise it stays Nothing,
            ' which VB concatenates as an empty string, so the set clause then ends after the
            ' second column.
            Dim sAuditUpdateValues As String
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sAuditUpdateValues = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            sb = New StringBuilder(766)

            sb.Append(" update Tp_Acciones_Estructura_Documental ")
            ' The ids are written with Integer.ToString rather than QueryLiteral.FromNumber. For
            ' an Integer this gives plain digits, so 900 becomes "900".
            sb.Append(" set id_estructura_nueva_entrega= " & iIdEstructuraNuevaEntrega.ToString)
            sb.Append(" , id_estructura_en_nueva_entrega= " & iIdEstructuraEnNuevaEntrega.ToString)
            ' Any audit set-clause is appended straight after the second assignment, so it must
            ' carry its own leading comma.
            sb.Append(" " & sAuditUpdateValues)
            sb.Append(" ")
            ' The filter uses only id_estructura, so every action row for that structure is
            ' updated. For example, the arguments (900, 120, 905) produce "set
            ' id_estructura_nueva_entrega= 900 , id_estructura_en_nueva_entrega= 905 ... where
            ' id_estructura= 120". Note that the second argument is the key, while the third is
            ' the second value being set.
            sb.Append(" where id_estructura= " & iIdEstructura.ToString)

            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Genera el comando para actualizar id_estructura_nueva_entrega e id_estructura_anterior_en_nueva_entrega en TP_Acciones_Estructura_Documental
    ''' </summary>
    Friend Function dbCmdUpdateAccionesEstructuraDocumentalIdEstructuraAnteriorEnNuevaEntrega(ByVal iIdEstructuraNuevaEntrega As Integer, ByVal iIdEstructuraAnterior As Integer, ByVal iIdEstructuraAnteriorEnNuevaEntrega As Integer, ByVal oAuditValues() As Object) As Data.IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As Data.IDbCommand

        Try
            sb = New StringBuilder
            Dim sAuditUpdateValues As String
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sAuditUpdateValues = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            sb = New StringBuilder(766)

            ' Same shape as the previous update, but it writes
            ' id_estructura_anterior_en_nueva_entrega instead of id_estructura_en_nueva_entrega.
            sb.Append(" update Tp_Acciones_Estructura_Documental ")
            sb.Append(" set id_estructura_nueva_entrega= " & iIdEstructuraNuevaEntrega.ToString)
            sb.Append(" , id_estructura_anterior_en_nueva_entrega= " & iIdEstructuraAnteriorEnNuevaEntrega.ToString)
            sb.Append(" " & sAuditUpdateValues)
            sb.Append(" ")
            ' Matches on id_estructura_anterior, so this updates the rows that name
            ' iIdEstructuraAnterior as their previous structure rather than as their own id.
            sb.Append(" where id_estructura_anterior= " & iIdEstructuraAnterior.ToString)

            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

        Return dbCmd

    End Function


#End Region

#End Region

#Region "Comandos de Base de Datos"

    ''' <summary>
    ''' Lists each grouping's description with its document title type, grouping id and branch id.
    ''' It walks section documents → sections → grouping links → groupings → branch links →
    ''' branches.
    ''' </summary>
    Friend Function dbCmdSelectAgrupacionDeTipoDocumento() As Data.IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As Data.IDbCommand

        Try
            sb = New StringBuilder
            sb.Append("SELECT Tipos_TP_Agrupaciones.Descripcion, Tipos_TP_Secciones_Documentos.Id_Tipo_Documento_Titulo, Tipos_TP_Agrupaciones.Id_Tipo_Agrupacion,Tipos_TP_Ramas_Agrupaciones.Id_Tipo_Rama ")
            sb.Append("FROM Tipos_TP_Secciones_Documentos INNER JOIN ")
            sb.Append("Tipos_TP_Secciones ON Tipos_TP_Secciones_Documentos.Id_Tipo_Seccion = Tipos_TP_Secciones.Id_Tipo_Seccion INNER JOIN ")
            sb.Append("Tipos_TP_Agrupaciones_Secciones ON Tipos_TP_Secciones.Id_Tipo_Seccion = Tipos_TP_Agrupaciones_Secciones.Id_Tipo_Seccion INNER JOIN ")
            sb.Append("Tipos_TP_Agrupaciones ON Tipos_TP_Agrupaciones_Secciones.Id_Tipo_Agrupacion = Tipos_TP_Agrupaciones.Id_Tipo_Agrupacion INNER JOIN ")
            sb.Append("Tipos_TP_Ramas_Agrupaciones ON Tipos_TP_Agrupaciones.Id_Tipo_Agrupacion = Tipos_TP_Ramas_Agrupaciones.Id_Tipo_Agrupacion INNER JOIN ")
            ' No column of Tipos_TP_Ramas is selected, but the inner join still drops any branch
            ' link that has no matching branch row.
            sb.Append("Tipos_TP_Ramas ON Tipos_TP_Ramas_Agrupaciones.Id_Tipo_Rama = Tipos_TP_Ramas.Id_Tipo_Rama ")
            ' The null-Fecha_Final test is applied to exactly three tables: sections,
            ' grouping-section links and groupings.
            sb.Append("WHERE (Tipos_TP_Secciones.Fecha_Final IS NULL) AND (Tipos_TP_Agrupaciones_Secciones.Fecha_Final IS NULL) AND (Tipos_TP_Agrupaciones.Fecha_Final IS NULL)")
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Reads every row of the table named sNombreTabla followed by "_Idiomas"; for example,
    ''' "Tipos_TP_Ramas" reads Tipos_TP_Ramas_Idiomas. The name is inserted verbatim, so it must be
    ''' a real table name.
    ''' </summary>
    Friend Function dbCmdSelectTablaTiposIdiomas(ByVal sNombreTabla As String) As Data.IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As Data.IDbCommand

        Try

            sb = New StringBuilder
            sb.Append("SELECT * ")
            sb.Append("FROM " & sNombreTabla + "_Idiomas ")
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Joins the language table (alias ti) to its base table (alias t) on the column named
    ''' sCampoJoin, which must exist in both. For example, ("Tipos_TP_Ramas", "Id_Tipo_Rama", 2,
    ''' True) produces "... INNER JOIN Tipos_TP_Ramas t ON ti.Id_Tipo_Rama= t.Id_Tipo_Rama WHERE
    ''' ti.id_idioma =" followed by the literal for 2 and the Fecha_Final test.
    ''' </summary>
    Friend Function dbCmdSelectTablaTiposIdiomas(ByVal sNombreTabla As String, ByVal sCampoJoin As String, ByVal iIdioma As Integer, ByVal bVigentes As Boolean) As Data.IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As Data.IDbCommand

        Try

            sb = New StringBuilder
            ' Over a join, SELECT * returns the columns of both tables, so the join column appears
            ' twice in the result.
            sb.Append("SELECT * ")
            sb.Append(" FROM " & sNombreTabla + "_Idiomas ti ")
            sb.Append(" INNER JOIN " & sNombreTabla + " t ON ti." + sCampoJoin + "= t." + sCampoJoin + "")
            sb.Append(" WHERE ti.id_idioma =" + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma))

            ' When bVigentes is True, the base table must have a Fecha_Final column; the filter
            ' keeps only rows where it is null.
            If bVigentes Then sb.Append(" AND t.Fecha_Final is null ")
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Selects whatever sCampo names from Documentos; the text is inserted verbatim, so it may also
    ''' be a comma-separated list of columns.
    ''' </summary>
    Friend Function dbCmdSelectCampoTablaDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCampo As String) As Data.IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As Data.IDbCommand

        Try

            sb = New StringBuilder
            sb.Append(" Select " & sCampo & " ")
            sb.Append("FROM Documentos ")
            sb.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            ' An iIdDocumento of 0 leaves out the document filter, so the query returns the field
            ' for every document of the expediente.
            If iIdDocumento <> 0 Then
                sb.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            End If
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Libro_Ordenes twin of the Documentos select, with the same verbatim column text and the same
    ''' rule that 0 means every document.
    ''' </summary>
    Friend Function dbCmdSelectCampoTablaLO(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCampo As String) As Data.IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As Data.IDbCommand

        Try

            sb = New StringBuilder
            sb.Append(" Select " & sCampo & " ")
            sb.Append("FROM Libro_Ordenes ")
            sb.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            If iIdDocumento <> 0 Then
                sb.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            End If
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Sets column sCampo of one Documentos row and stamps the modification date and user. Unlike
    ''' the select, iIdDocumento is always filtered on, even when it is 0.
    ''' </summary>
    Function dbCmdUpdateCampoTablaDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCampo As String, sValor As String, sUsuario As String) As Data.IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As Data.IDbCommand

        Try
            sb = New StringBuilder
            ' CDbl parses sValor using the current culture, so "12,5" and "12.5" may give
            ' different numbers. Text that is not numeric throws, and the Catch below logs the
            ' error and rethrows it as LogSavedException.
            sb.Append(" Update Documentos set " + sCampo + "=" + Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(sValor)))
            ' Now() is the local time of the machine building the command, not the database
            ' server's time.
            sb.Append(" ,ultima_modificacion_Fecha = " + Database.Item("DBCentral").QueryLiteral.FromDateTime(Now()) + " ")
            sb.Append(" ,ultima_modificacion_usuario  = " + Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) + " ")
            sb.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sb.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Libro_Ordenes twin of the Documentos update: same numeric conversion of sValor, same time
    ''' stamp and same two-key filter.
    ''' </summary>
    Function dbCmdUpdateCampoTablaLO(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCampo As String, sValor As String, sUsuario As String) As Data.IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As Data.IDbCommand

        Try
            sb = New StringBuilder
            sb.Append(" Update Libro_Ordenes set " + sCampo + "=" + Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(sValor)))
            sb.Append(" ,ultima_modificacion_Fecha = " + Database.Item("DBCentral").QueryLiteral.FromDateTime(Now()) + " ")
            sb.Append(" ,ultima_modificacion_usuario  = " + Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) + " ")
            sb.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sb.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Inserts one estructura_documental row. Unlike the history insert, the audit column list and
    ''' values arrive ready-made from the caller, so pass empty strings when there are no audit
    ''' columns.
    ''' </summary>
    Public Function dbCmdInsertEstructuraDocumental(ByVal iIdEstructura As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                    ByVal sIdPadre As String, ByVal sIdDocumentacion As String, ByVal sIdGrupoDocumental As String, ByVal iIdTipoEstructura As Integer, _
                                                    ByVal sTitulo As String, ByVal iEnvioCompleto As Integer, ByVal sidEstructuraOriginal As String, ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String) As System.Data.IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As System.Data.IDbCommand

        Try

            sb = New StringBuilder(590)
            sb.Append("INSERT INTO estructura_documental ( id_estructura,id_expediente , id_documento , id_estructura_padre ")
            sb.Append(", id_documentacion , id_grupo_documental, id_tipo_estructura , titulo , fecha_inicial , envio_completo, id_estructura_original " & sAuditInsertInto & ") VALUES ( ")
            ' The Integer arguments are appended directly as digits, while the string ids go
            ' through FromString, so those three columns receive quoted literals.
            sb.Append(iIdEstructura)
            sb.Append(" ")
            sb.Append(", ")
            sb.Append(iIdExpediente)
            sb.Append(" ")
            sb.Append(", ")
            sb.Append(iIdDocumento)
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sIdPadre))
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sIdDocumentacion))
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sIdGrupoDocumental))
            sb.Append(" , ")
            sb.Append(iIdTipoEstructura)
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sTitulo))
            sb.Append(" , ")
            ' fecha_inicial is always set to the current local time; the caller cannot supply it.
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sb.Append(" , ")
            sb.Append(iEnvioCompleto)
            sb.Append(", ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sidEstructuraOriginal))
            sb.Append(" ")
            ' The audit values follow id_estructura_original with only a space between them, so
            ' this string must begin with its own comma when it is not empty.
            sb.Append(sAuditInsertValues)
            sb.Append(" ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)
            ' Returning inside the Try still runs the Finally block before the command reaches the
            ' caller.
            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Copies the file links of a previous structure to a new one. For example, (120, 80)
    ''' duplicates every estructura_documental_archivos row of structure 80 with id_estructura 120,
    ''' keeping its archive id, dates and last-modification fields unchanged.
    ''' </summary>
    Public Function dbCmdInsertEstructuraDocumentalArchivos(ByVal iIdEstructura As Integer, ByVal iIdEstructuraAnterior As Integer) As System.Data.IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As System.Data.IDbCommand

        Try

            sb = New StringBuilder(360)
            sb.Append("INSERT INTO estructura_documental_archivos ")
            ' INSERT ... SELECT without a column list fills columns by position, so these six
            ' selected expressions must match the table's column order and count.
            sb.Append("Select ")
            sb.Append(iIdEstructura)
            sb.Append(" , id_archivo , fecha_inicial , fecha_final , ultima_modificacion_fecha ")
            sb.Append(", ultima_modificacion_usuario ")
            sb.Append("FROM estructura_documental_archivos ")
            sb.Append("WHERE id_estructura = ")
            ' If structure iIdEstructuraAnterior has no file rows, the statement inserts nothing
            ' and raises no error.
            sb.Append(iIdEstructuraAnterior)

            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sb = Nothing

        End Try

        Return dbCmd

    End Function

#End Region

#End Region

End Module
