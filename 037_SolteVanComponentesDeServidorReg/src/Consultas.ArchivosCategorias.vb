' Builds, without executing, the SQL commands against the "DBCentral" database that read, insert,
' update and delete file records in Archivos_Categorias, CFO_Archivos,
' Archivos_Categorias_Libro_Ordenes and the historical category table, and that look up localized
' file-type names. Each function follows the same pattern: it assembles SQL text in a
' StringBuilder, embeds every argument as a literal through QueryLiteral, and hands the text to
' NewCommand. The returned IDbCommand belongs to the caller, who executes and disposes it. If
' building fails, the function disposes any partly created command, logs the exception through
' LogServer and throws LogSavedException instead. The insert functions add audit columns only when
' Audit reports them present, and the update that marks orders as downloaded pairs with the insert
' that stores them as not downloaded.
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor
Imports Generic
Imports Generic.Databases
Imports System.Text
Imports Generic.ServiceComponents

Partial Public Module Consultas

#Region "Select"
    ''' <summary>
    ''' Returns the files of one document in one category, each with its type name in one language.
    ''' Because of the inner join, a file whose type has no name row for iIdIdioma is missing from
    ''' the result. For example, with iIdIdioma = 2, only files whose type has a language-2 name
    ''' come back. No ORDER BY is added, so row order is up to the database.
    ''' </summary>
    Public Function dbCmdSelectArchivosCategorias(ByVal iIdExpediente As Int32, ByVal iIdDocumento As Integer, ByVal iIdIdioma As Int32, ByVal iIdTipoCategoria As TiposCategoriasArchivos) As IDbCommand
        Dim oSelect As StringBuilder
        Dim oCmd As IDbCommand = Nothing

        Try
            oSelect = New StringBuilder
            oSelect.Append("Select Id_Archivo, Ruta, Archivos_Categorias.Id_Tipo_Archivo, Fecha_Alta, Nombre ")
            oSelect.Append("FROM Archivos_Categorias INNER JOIN Tipos_Archivos_Categorias_Idiomas On Archivos_Categorias.Id_Tipo_Archivo=Tipos_Archivos_Categorias_Idiomas.Id_Tipo_Archivo ")
            oSelect.Append("WHERE ")
            ' Each argument becomes a literal through QueryLiteral instead of being concatenated
            ' by hand, so the text format of numbers comes from the database object.
            oSelect.Append("  Id_Expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSelect.Append(" And Id_Documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oSelect.Append(" And Id_idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            ' The enum argument is passed to FromNumber, so its underlying numeric value is what
            ' appears in the SQL. The same value filters both joined tables, which keeps each file
            ' paired only with the name rows of its own category.
            oSelect.Append(" And Archivos_Categorias.Id_Tipo_Archivo_Categoria= " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoCategoria))
            oSelect.Append(" And Tipos_Archivos_Categorias_idiomas.Id_Tipo_Archivo_Categoria= " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoCategoria))

            ' NewCommand is the last step in the Try. If any earlier Append throws, oCmd is still
            ' Nothing and the Catch has nothing to dispose.
            oCmd = Database("DBCentral").NewCommand(oSelect.ToString)

        Catch ex As Exception
            ' Cleanup shared by every function in this module: dispose the command only if it was
            ' created, log the original exception, then raise LogSavedException. Callers never see
            ' the original exception type; its details exist only in the log file.
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Clearing oSelect only drops the local reference to the builder; it has no effect on
            ' the command being returned.
            oSelect = Nothing
        End Try
        ' On success the command is returned unexecuted, and its execution and disposal are left
        ' to the caller.
        Return oCmd
    End Function

    ''' <summary>
    ''' Sets id_almacen on every Archivos_Categorias row whose ruta equals sRuta exactly. Matching
    ''' is by path, not by id, so several rows with the same path are all updated, and a path with
    ''' no match updates zero rows without any error here.
    ''' </summary>
    Public Function dbCmdUpdateIdAlmacenArchivosCategorias(ByVal sRuta As String, ByVal iIdAlmacen As Integer) As IDbCommand
        Dim oSelect As StringBuilder
        Dim oCmd As IDbCommand = Nothing

        Try
            oSelect = New StringBuilder
            oSelect.Append("update ")
            oSelect.Append(" Archivos_Categorias  ")
            oSelect.Append(" Set id_almacen =  " & Database("DBCentral").QueryLiteral.FromNumber(iIdAlmacen))
            oSelect.Append(" WHERE ")
            oSelect.Append(" ruta  = " & Database("DBCentral").QueryLiteral.FromString(sRuta))

            oCmd = Database("DBCentral").NewCommand(oSelect.ToString)

        Catch ex As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSelect = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Same statement aimed at Archivos_Categorias_historico. Changing both the current and
    ''' historical rows for a path requires building and running both commands.
    ''' </summary>
    Public Function dbCmdUpdateIdAlmacenArchivosCategoriashistorico(ByVal sRuta As String, ByVal iIdAlmacen As Integer) As IDbCommand
        Dim oSelect As StringBuilder
        Dim oCmd As IDbCommand = Nothing

        Try
            oSelect = New StringBuilder
            oSelect.Append("update ")
            oSelect.Append(" Archivos_Categorias_historico  ")
            oSelect.Append(" Set id_almacen =  " & Database("DBCentral").QueryLiteral.FromNumber(iIdAlmacen))
            oSelect.Append(" WHERE ")
            oSelect.Append(" ruta  = " & Database("DBCentral").QueryLiteral.FromString(sRuta))

            oCmd = Database("DBCentral").NewCommand(oSelect.ToString)

        Catch ex As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSelect = Nothing
        End Try
        Return oCmd
    End Function



    ''' <summary>
    ''' Finds CFO_Archivos rows by case, document and CFO file type, returning only Id_Archivo and
    ''' Ruta. The result can contain zero, one or many rows, with no ordering applied.
    ''' </summary>
    Public Function dbCmdSelectArchivoCFO(ByVal iIdExpediente As Int32, ByVal iIdDocumento As Integer, ByVal iIdTipoCFOArchivo As Integer) As IDbCommand
        Dim oSelect As StringBuilder
        Dim oCmd As IDbCommand = Nothing

        Try
            oSelect = New StringBuilder
            oSelect.Append("Select Id_Archivo, Ruta ")
            oSelect.Append("FROM CFO_Archivos ")
            oSelect.Append("WHERE Id_Expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSelect.Append(" And Id_Documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oSelect.Append(" And Id_Tipo_Archivo_CFO = " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoCFOArchivo))

            oCmd = Database("DBCentral").NewCommand(oSelect.ToString)

        Catch ex As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSelect = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Same lookup shape as the CFO version but over Archivos_Categorias, where the file type and
    ''' the category must both match.
    ''' </summary>
    Public Function dbCmdSelectArchivoCategorias(ByVal iIdExpediente As Int32, ByVal iIdDocumento As Integer, ByVal iIdTipoArchivo As Integer, ByVal iIdTipoCategoriaArchivo As TiposCategoriasArchivos) As IDbCommand
        Dim oSelect As StringBuilder
        Dim oCmd As IDbCommand = Nothing

        Try
            oSelect = New StringBuilder
            oSelect.Append("Select Id_Archivo, Ruta ")
            oSelect.Append("FROM Archivos_Categorias ")
            oSelect.Append("WHERE Id_Expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSelect.Append(" And Id_Documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oSelect.Append(" And Id_Tipo_Archivo = " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoArchivo))
            oSelect.Append(" And Id_Tipo_Archivo_Categoria = " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoCategoriaArchivo))

            oCmd = Database("DBCentral").NewCommand(oSelect.ToString)

        Catch ex As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSelect = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Overload chosen when a single id is passed; it returns the descriptive columns of one
    ''' CFO_Archivos row. For example, dbCmdSelectArchivoCFO(42) selects this one, while
    ''' dbCmdSelectArchivoCFO(7, 3, 1) selects the three-argument version above.
    ''' </summary>
    Public Function dbCmdSelectArchivoCFO(ByVal iIdArchivo As Int32) As IDbCommand
        Dim oSelect As StringBuilder
        Dim oCmd As IDbCommand = Nothing

        Try
            oSelect = New StringBuilder
            oSelect.Append("Select Id_Expediente, Id_Documento, Id_Tipo_Archivo_CFO, Fecha_Alta, Ruta ")
            oSelect.Append("FROM CFO_Archivos ")
            oSelect.Append("WHERE Id_Archivo = " & Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo))

            oCmd = Database("DBCentral").NewCommand(oSelect.ToString)

        Catch ex As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSelect = Nothing
        End Try
        Return oCmd
    End Function


    ''' <summary>
    ''' Single-row read by Id_Archivo. Besides the columns of the CFO counterpart, it returns the
    ''' category and id_almacen, which is the value written by the path-based id_almacen updates
    ''' above.
    ''' </summary>
    Public Function dbCmdSelectArchivoCategorias(ByVal iIdArchivo As Int32) As IDbCommand
        Dim oSelect As StringBuilder
        Dim oCmd As IDbCommand = Nothing

        Try
            oSelect = New StringBuilder
            oSelect.Append("Select Id_Expediente, Id_Documento, Id_Tipo_Archivo, Fecha_Alta, Ruta, id_tipo_archivo_categoria, id_almacen ")
            oSelect.Append("FROM Archivos_Categorias ")
            oSelect.Append("WHERE Id_Archivo = " & Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo))

            oCmd = Database("DBCentral").NewCommand(oSelect.ToString)

        Catch ex As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSelect = Nothing
        End Try
        Return oCmd
    End Function

#End Region

#Region "Delete"
    ''' <summary>
    ''' Deletes the CFO_Archivos row with the given id. An id that does not exist deletes nothing
    ''' and raises no error here.
    ''' </summary>
    Public Function dbCmdDeleteArchivoCFO(ByVal iIdArchivo As Int32) As IDbCommand
        Dim oSelect As StringBuilder
        Dim oCmd As IDbCommand = Nothing

        Try
            oSelect = New StringBuilder
            oSelect.Append("DELETE ")
            oSelect.Append("FROM CFO_Archivos ")
            oSelect.Append("WHERE Id_Archivo = " & Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo))

            oCmd = Database("DBCentral").NewCommand(oSelect.ToString)

        Catch ex As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSelect = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Removes only the document's Archivos_Categorias rows whose category is 1 and whose file type
    ''' is 5. These constants are sent as literals through FromNumber, the same way as the
    ''' arguments.
    ''' </summary>
    Public Function dbCmdDeleteArchivoDiligenciaCFO(ByVal iIdExpediente As Int32, ByVal iIdDocumento As Integer) As IDbCommand
        Dim oSelect As StringBuilder
        Dim oCmd As IDbCommand = Nothing

        Try
            oSelect = New StringBuilder
            oSelect.Append("DELETE ")
            oSelect.Append("FROM Archivos_Categorias ")
            oSelect.Append("WHERE Id_Expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSelect.Append(" And Id_Documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oSelect.Append(" And Id_Tipo_Archivo_Categoria = " & Database("DBCentral").QueryLiteral.FromNumber(1))
            oSelect.Append(" And Id_Tipo_Archivo = " & Database("DBCentral").QueryLiteral.FromNumber(5))

            oCmd = Database("DBCentral").NewCommand(oSelect.ToString)

        Catch ex As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSelect = Nothing
        End Try
        Return oCmd
    End Function
    ''' <summary>
    ''' Broader than the previous delete: there is no file-type filter, so every category-1 row of
    ''' the document is removed, including the ones the previous command targets.
    ''' </summary>
    Public Function dbCmdDeleteArchivosCFO(ByVal iIdExpediente As Int32, ByVal iIdDocumento As Integer) As IDbCommand
        Dim oSelect As StringBuilder
        Dim oCmd As IDbCommand = Nothing

        Try
            oSelect = New StringBuilder
            oSelect.Append("DELETE ")
            oSelect.Append("FROM Archivos_Categorias ")
            oSelect.Append("WHERE Id_Expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSelect.Append(" And Id_Documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oSelect.Append(" And Id_Tipo_Archivo_Categoria = " & Database("DBCentral").QueryLiteral.FromNumber(1))

            oCmd = Database("DBCentral").NewCommand(oSelect.ToString)

        Catch ex As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSelect = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Deletes one Archivos_Categorias row by id. The statement itself names only this table, so
    ''' rows keyed by the same Id_Archivo in Archivos_Categorias_Libro_Ordenes are not touched by
    ''' it.
    ''' </summary>
    Public Function dbCmdDeleteArchivoCategorias(ByVal iIdArchivo As Int32) As IDbCommand
        Dim oSelect As StringBuilder
        Dim oCmd As IDbCommand = Nothing

        Try
            oSelect = New StringBuilder
            oSelect.Append("DELETE ")
            oSelect.Append("FROM Archivos_Categorias ")
            oSelect.Append("WHERE Id_Archivo = " & Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo))

            oCmd = Database("DBCentral").NewCommand(oSelect.ToString)

        Catch ex As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSelect = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Removes the document's rows that carry an Id_Estructura and keeps those where it is NULL.
    ''' "Is Not null" is used because comparing with = NULL would match no rows in SQL.
    ''' </summary>
    Public Function dbCmdDeleteArchivoCategoriasDeDocumentoEnlazadasAEstructura(ByVal iIdExpediente As Int32, ByVal iIdDocumento As Integer) As IDbCommand
        Dim oSelect As StringBuilder
        Dim oCmd As IDbCommand = Nothing

        Try
            oSelect = New StringBuilder
            oSelect.Append("DELETE ")
            oSelect.Append("FROM Archivos_Categorias ")
            oSelect.Append("WHERE Id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSelect.Append(" And Id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oSelect.Append(" And Id_estructura Is Not null ")

            oCmd = Database("DBCentral").NewCommand(oSelect.ToString)

        Catch ex As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSelect = Nothing
        End Try
        Return oCmd
    End Function
#End Region

#Region "Nombre Archivo CFO"
    ''' <summary>
    ''' Looks up the localized name of a CFO file type. If the type has no row for iIdIdioma, the
    ''' inner join yields an empty result, not a NULL name.
    ''' </summary>
    Public Function dbCmdSelectNombreArchivoCFO(ByVal iIdTipoArchivoCFO As Int32, ByVal iIdIdioma As Integer) As IDbCommand
        Dim oSelect As StringBuilder
        Dim oCmd As IDbCommand = Nothing

        Try
            oSelect = New StringBuilder
            oSelect.Append("Select ai.Nombre ")
            oSelect.Append("FROM TIPOS_Archivos_CFO a ")
            oSelect.Append("INNER JOIN TIPOS_Archivos_CFO_Idiomas ai On a.Id_Tipo_Archivo_CFO = ai.Id_Tipo_Archivo_CFO ")
            oSelect.Append("WHERE a.Id_Tipo_Archivo_CFO = " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoArchivoCFO))
            oSelect.Append(" And Id_Idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma))

            oCmd = Database("DBCentral").NewCommand(oSelect.ToString)

        Catch ex As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSelect = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' This returns the localized name through TIPOS_Archivos_Categorias_Idiomas, joined on
    ''' Id_Tipo_Archivo and Id_Tipo_Archivo_Categoria. The language filter picks a single translation.
    ''' </summary>
    Public Function dbCmdSelectNombreArchivoCategorias(ByVal iIdTipoArchivo As Int32, ByVal iIdIdioma As Integer, ByVal iIdTipoCategoriaArchivo As TiposCategoriasArchivos) As IDbCommand
        Dim oSelect As StringBuilder
        Dim oCmd As IDbCommand = Nothing

        Try
            oSelect = New StringBuilder
            oSelect.Append("Select ai.Nombre ")
            oSelect.Append("FROM TIPOS_Archivos a ")
            oSelect.Append("INNER JOIN TIPOS_Archivos_Categorias_Idiomas ai On a.Id_Tipo_Archivo = ai.Id_Tipo_Archivo And a.Id_Tipo_Archivo_Categoria = ai.Id_Tipo_Archivo_Categoria ")
            oSelect.Append("WHERE a.Id_Tipo_Archivo = " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoArchivo))
            oSelect.Append(" And Id_Idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            ' The join already equates the two category columns, so these two filters together
            ' limit the result to the one requested category on both sides.
            oSelect.Append(" And ai.Id_tipo_archivo_categoria = " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoCategoriaArchivo))
            oSelect.Append(" And a.Id_tipo_archivo_categoria = " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoCategoriaArchivo))

            oCmd = Database("DBCentral").NewCommand(oSelect.ToString)

        Catch ex As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSelect = Nothing
        End Try
        Return oCmd
    End Function
#End Region

#Region "Insert"
    ''' <summary>
    ''' Builds the insert for a CFO_Archivos row. The caller supplies Id_Archivo; nothing here
    ''' generates it. The iIdTipoArchivo argument is stored in Id_Tipo_Archivo_CFO.
    ''' </summary>
    Friend Function dbCmdInsertCFOArchivo(ByVal iIdArchivo As Integer, ByVal iIdExpediente As Int32, ByVal iIdDocumento As Integer, ByVal iIdTipoArchivo As Integer, ByVal sRuta As String, oAuditValues() As Object) As IDbCommand
        Dim oInsert As StringBuilder
        Dim oCmd As IDbCommand = Nothing
        Try
            oInsert = New StringBuilder
            Dim usuarioAlta As String = ""
            Dim usuarioAltaParam As String = ""

            ' When audit columns are absent, both strings stay empty and the statement keeps
            ' exactly six columns and six values. When they are present, the column text and value
            ' text are appended at matching points, after Fecha_Alta and after its value, so their
            ' entries must line up. oAuditValues is read only in that case.
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                usuarioAlta = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns()
                usuarioAltaParam = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If


            oInsert.Append("INSERT INTO CFO_Archivos (Id_Archivo, Id_Expediente, Id_Documento, Id_Tipo_Archivo_CFO, Ruta, Fecha_Alta ")
            oInsert.Append(usuarioAlta & " ) VALUES ")
            oInsert.Append("( " & Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo))
            oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoArchivo))
            oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromString(sRuta))
            ' Fecha_Alta is the local server time when the command is built, not when it runs. A
            ' command built and executed later stores the earlier time.
            oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(Now))
            oInsert.Append(usuarioAltaParam & ")")

            oCmd = Database("DBCentral").NewCommand(oInsert.ToString)

        Catch ex As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oInsert = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Builds the insert for an Archivos_Categorias row with a caller-supplied Id_Archivo. The
    ''' values follow the column order, which places the file type before the category, even though
    ''' the parameters list the category first.
    ''' </summary>
    Friend Function dbCmdInsertArchivosCategorias(ByVal iIdArchivo As Integer, ByVal iIdExpediente As Int32, ByVal iIdDocumento As Integer, ByVal iIdEstructura As Number, ByVal iIdTipoCategoriasArchivos As TiposCategoriasArchivos, ByVal iIdTipoArchivo As Integer, ByVal sClasificador As String, ByVal sRuta As String, oAuditValues() As Object) As IDbCommand
        Dim oInsert As StringBuilder
        Dim oCmd As IDbCommand = Nothing
        Try
            oInsert = New StringBuilder
            Dim usuarioAlta As String = ""
            Dim usuarioAltaParam As String = ""

            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                usuarioAlta = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns()
                usuarioAltaParam = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            oInsert.Append("INSERT INTO Archivos_Categorias (Id_Archivo,Id_Expediente,Id_Documento,Id_Estructura,Id_Tipo_Archivo,Id_Tipo_Archivo_Categoria,Clasificador,Ruta,Fecha_Alta ")
            oInsert.Append(usuarioAlta & " ) VALUES ")
            oInsert.Append("( " & Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo))
            oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' A document id of -1 is stored as SQL NULL. For example, iIdDocumento = -1 produces
            ' ", NULL", while 7 produces ", 7". No other argument gets this treatment here.
            If iIdDocumento = -1 Then oInsert.Append(", NULL") Else oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdEstructura))
            oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoArchivo))
            oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoCategoriasArchivos))
            ' The classifier and path are sent through FromString, so the text of each becomes a
            ' string literal inside the statement.
            oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromString(sClasificador))
            oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromString(sRuta))
            oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(Now))
            oInsert.Append(usuarioAltaParam & ")")

            oCmd = Database("DBCentral").NewCommand(oInsert.ToString)

        Catch ex As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oInsert = Nothing
        End Try
        Return oCmd
    End Function
    ''' <summary>
    ''' Builds the insert for one order line of a file: order id, order number, page range and
    ''' Fecha_Inicial set to the build time. The page numbers are stored as given, with no check
    ''' that iPagInicial is at most iPagFinal.
    ''' </summary>
    Friend Function dbCmdInsertArchivosCategoriasLibroOrdenes(ByVal iIdArchivo As Integer, ByVal iIdOrden As Integer, ByVal iNumOrden As Integer, ByVal iPagInicial As Integer, ByVal iPagFinal As Integer, oAuditValues() As Object) As IDbCommand
        Dim oInsert As StringBuilder
        Dim oCmd As IDbCommand = Nothing
        Try
            oInsert = New StringBuilder
            Dim usuarioAlta As String = ""
            Dim usuarioAltaParam As String = ""

            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                usuarioAlta = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns()
                usuarioAltaParam = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If


            oInsert.Append("INSERT INTO Archivos_Categorias_Libro_Ordenes (Id_Archivo,Id_Orden,Orden,Fecha_Inicial,Pagina_Inicial,Pagina_Final, Descargado ")
            oInsert.Append(usuarioAlta & " ) VALUES ")
            oInsert.Append("( " & Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo))
            oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdOrden))
            oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iNumOrden))
            oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(Now))
            oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iPagInicial))
            oInsert.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iPagFinal))
            ' Each new order starts with Descargado = 0. dbCmdUpdateDescargadoArchivoLibroOrdenes
            ' is what later sets it to 1.
            oInsert.Append(", 0 ")
            oInsert.Append(usuarioAltaParam & ")")

            oCmd = Database("DBCentral").NewCommand(oInsert.ToString)

        Catch ex As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oInsert = Nothing
        End Try
        Return oCmd
    End Function
#End Region

#Region "Update"
    ''' <summary>
    ''' Sets Descargado = 1 on every Archivos_Categorias_Libro_Ordenes row with this Id_Archivo, so
    ''' all orders stored for the file are marked at once. Running it again leaves the rows
    ''' unchanged.
    ''' </summary>
    Friend Function dbCmdUpdateDescargadoArchivoLibroOrdenes(ByVal iIdArchivo As Integer, ByVal oAuditUpdate() As Object) As IDbCommand
        Dim oUpdate As StringBuilder
        Dim oCmd As IDbCommand = Nothing

        Try
            ' 153 is only the builder's initial capacity. The StringBuilder grows past it when the
            ' text is longer, so the value affects allocation, not the SQL.
            oUpdate = New StringBuilder(153)
            Dim usuarioModif As String = ""
            ' The audit update text is read only when audit columns exist. Otherwise usuarioModif
            ' stays empty and the statement has just the Descargado assignment.
            If Generic.Databases.Audit.IsAuditColumnsPresent Then usuarioModif = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            oUpdate.Append("UPDATE Archivos_Categorias_Libro_Ordenes Set ")
            oUpdate.Append(" Descargado = 1 ")
            ' The audit text goes between the assignment and the WHERE clause. Without audit, the
            ' trailing space of " Descargado = 1 " is what separates it from the WHERE keyword
            ' appended next.
            oUpdate.Append(usuarioModif)
            oUpdate.Append("WHERE id_Archivo = ")
            oUpdate.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo))

            oCmd = Database("DBCentral").NewCommand(oUpdate.ToString)

        Catch ex As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oUpdate = Nothing
        End Try
        Return oCmd
    End Function

#End Region


End Module
