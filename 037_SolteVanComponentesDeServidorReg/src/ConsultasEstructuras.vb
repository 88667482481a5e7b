' Builds SQL commands against the DBCentral database for the Estructura_Documental tree of
' structures, their links to files, file send history and signature certificates, but runs none of
' them. Each function builds the statement in a StringBuilder, puts numeric ids in through
' QueryLiteral.FromNumber, and passes the text to NewCommand; the caller then runs and disposes
' the returned IDbCommand. Structures link to their parents through id_estructura_padre. The
' selects cover a whole expediente, a single node, its children and the latest root. The deletes
' remove rows, children and file links one table at a time, and the caller chooses the order. The
' ActivarTraza application setting adds extra columns to several selects. Every failure is written
' to the log file and surfaces as a LogSavedException.
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases.Database
Imports Generic.Databases
Imports Generic.Reports
Imports System
Imports System.Configuration
Imports System.Data
Imports System.Text

Partial Friend Module ConsultasEstructuras

#Region "consultar"

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    ' Nombre:               cmdSelectCampoTablaEstructuraDocumental
    ' 
    ' Descripción:          Crea un comando de selección de un campo de
    '                       estructura_documental para una estructura
    '
    ' Parámetros Entrada:   Id. de estructura y campo
    '
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Friend Function dbCmdSelectCampoTablaEstructuraDocumental(ByVal iIdEstructura As Integer, ByVal sCampo As String) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder
            ' sCampo is written into the select list as given, so it must be a column name or
            ' column list such as "titulo" or "id_estructura_padre, titulo"; nothing here checks
            ' it, and an empty value leaves "Select  FROM" in the text.
            sbSQL.Append(" Select " & sCampo & " ")
            sbSQL.Append("FROM Estructura_Documental ")

            ' The id is formatted by the DBCentral QueryLiteral helper rather than concatenated
            ' directly, so its text follows that provider's numeric literal format. If no row has
            ' this id, the command returns an empty result rather than an error.
            sbSQL.Append("WHERE id_estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmd

        Catch exc As Exception

            If dbCmd IsNot Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            ' The log receives the original exception; the LogSavedException thrown in its place
            ' is created without an inner exception, so callers learn only that the failure was
            ' logged and must read the log for details.
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    ' Nombre:               cmdSelectCampoTablaEstructuraDocumental
    ' 
    ' Descripción:          Crea un comando de selección de un campo de
    '                       estructura_documental según un filtro
    '
    ' Parámetros Entrada:   Filtro y campo
    '
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Friend Function dbCmdSelectCampoTablaEstructuraDocumental(ByVal sFiltro As String, ByVal sCampo As String) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder
            ' sCampo follows the same rule as in the overload that takes an id: it is placed
            ' verbatim in the select list.
            sbSQL.Append(" Select " & sCampo & " ")
            sbSQL.Append("FROM Estructura_Documental ")

            ' sFiltro is appended after WHERE exactly as given, so it must be a complete condition
            ' on Estructura_Documental columns, for example "id_expediente = 7 AND id_documento =
            ' 3". An empty filter leaves a bare WHERE that the database will reject when the
            ' command runs.
            sbSQL.Append("WHERE " & sFiltro & "" & "")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmd

        Catch exc As Exception

            If dbCmd IsNot Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    ' Nombre:               cmdDeleteArchivosHistoricoEnvios
    ' 
    ' Descripción:          Crea un comando de borrado de entradas en archivos_historico_envios
    '                       asociadas a un archivo
    '
    ' Parámetros Entrada:   Id. de archivo
    '
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Friend Function dbCmdDeleteArchivosHistoricoEnvios(ByVal iIdArchivo As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder
            ' Removes every history row for the file, whether there are none or many. A file with
            ' no history makes the statement affect zero rows, which is not an error.
            sbSQL.Append("DELETE FROM Archivos_Historico_envios ")

            sbSQL.Append("WHERE id_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmd

        Catch exc As Exception

            If dbCmd IsNot Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    ' Nombre:               cmdDeleteArchivos
    ' 
    ' Descripción:          Crea un comando de borrado de un archivo
    '
    ' Parámetros Entrada:   Id. de archivo
    '
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Friend Function dbCmdDeleteArchivos(ByVal iIdArchivo As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder
            ' Removes only the Archivos row. The structure links in estructura_documental_archivos
            ' and the history rows with the same id are separate tables, handled by
            ' dbCmdDeleteEstructuraDocumentalArchivos and dbCmdDeleteArchivosHistoricoEnvios.
            sbSQL.Append("DELETE FROM Archivos ")

            sbSQL.Append("WHERE id_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmd

        Catch exc As Exception

            If dbCmd IsNot Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    ' Nombre:               cmdDeleteEstructuraDocumentalArchivos
    ' 
    ' Descripción:          Crea un comando de borrado de entradas en EstructuraDocumentalArchivos
    '                       asociados a una estructura
    '
    ' Parámetros Entrada:   idEstructura
    '
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Friend Function dbCmdDeleteEstructuraDocumentalArchivos(ByVal iIdEstructura As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder
            ' Removes every file link of the structure, but not the Archivos rows the links point
            ' to. Those stay until dbCmdDeleteArchivos is run for each file id.
            sbSQL.Append("DELETE FROM estructura_documental_Archivos ")

            sbSQL.Append("WHERE id_estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmd

        Catch exc As Exception

            If dbCmd IsNot Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    ' Nombre:               cmdDeleteEstructuraDocumental
    ' 
    ' Descripción:          Crea un comando de borrado de la estructura de un exp.
    '
    ' Parámetros Entrada:   Id. de estructuras
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Friend Function dbCmdDeleteEstructuraDocumental(ByVal iIdEstructura As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder
            ' Deletes just the row with this id. Its children, which refer to it through
            ' id_estructura_padre, and its file links are not removed by this statement.
            sbSQL.Append("DELETE FROM estructura_documental ")

            sbSQL.Append("WHERE id_estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmd

        Catch exc As Exception

            If dbCmd IsNot Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    ' Nombre:               cmdDeleteEstructuraDocumentalConIdEstructuraPadre
    ' 
    ' Descripción:          Crea un comando de borrado de las estructuras hijas de una
    '                       estructura.
    '
    ' Parámetros Entrada:   Id. de la estructura padre
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Friend Function dbCmdDeleteEstructuraDocumentalConIdEstructuraPadre(ByVal iIdEstructuraPadre As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder
            ' Matches direct children only. For a tree 10 → 20 → 30, passing 10 deletes row 20,
            ' while row 30 keeps id_estructura_padre = 20. Each deeper level needs its own call
            ' with that level's parent id.
            sbSQL.Append("DELETE FROM estructura_documental ")

            sbSQL.Append("WHERE id_estructura_padre = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraPadre) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmd

        Catch exc As Exception

            If dbCmd IsNot Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    ' Nombre:               cmdSelectEstructuraDocumental
    ' 
    ' Descripción:          Crea un comando de selección de la estructura de un expediente.
    '
    ' Parámetros Entrada:   Id. de expediente y documento.
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Friend Function dbCmdSelectEstructuraDocumental(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            ' 313 is only the builder's starting capacity. It grows as text is appended, so the
            ' longer statement built when ActivarTraza is on still fits.
            sbSQL = New StringBuilder(313)
            ' Returns all structures of an expediente as DISTINCT rows. abs_id_estructura repeats
            ' the ORDER BY expression in the select list, which DISTINCT queries generally
            ' require.
            sbSQL.Append("SELECT distinct estructura_documental.id_estructura  as id_estructura, estructura_documental.id_estructura_padre as id_estructura_padre, estructura_documental.id_documentacion as id_documentacion, estructura_documental.id_tipo_estructura as id_tipo_estructura")

            sbSQL.Append(", estructura_documental.titulo  as titulo, estructura_documental.fecha_final as fecha_final, estructura_documental.envio_completo as envio_completo, estructura_documental.fecha_inicial as fecha_inicial,estructura_documental.id_documento as id_documento, estructura_documental.id_grupo_documental as id_grupo_documental, abs(estructura_documental.id_estructura) as abs_id_estructura ")
            ' The setting string is converted to a number for the comparison with 1, so a
            ' non-numeric value throws and ends as LogSavedException. These extra columns use the
            ' alias Estructura_Documental_1, which only the LEFT JOIN branch below defines, so
            ' both checks must test the same condition.
            If ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                sbSQL.Append(" ,estructura_documental.importada_version_procedencia as importada_version_procedencia, estructura_documental.orden as orden, estructura_documental.id_Estructura_original as id_Estructura_original,estructura_documental.id_fase as id_fase ")
                sbSQL.Append(" ,estructura_documental.id_Estructura_original_en_entrega_actual as id_Estructura_original_en_entrega_actual,Estructura_Documental_1.Titulo as Titulo_Estructura_Original,Estructura_Documental_1.Fecha_Inicial as Fecha_Inicial_Estructura_Original, Estructura_Documental.sello_background ")
            End If
            If ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                ' The self-join fetches the title and start date of the structure named by
                ' Id_Estructura_Original. Because it is a LEFT JOIN, rows without an original
                ' still appear, with Titulo_Estructura_Original and
                ' Fecha_Inicial_Estructura_Original NULL.
                sbSQL.Append(" FROM estructura_documental LEFT JOIN Estructura_Documental AS Estructura_Documental_1 ON estructura_documental.Id_Estructura_Original = Estructura_Documental_1.Id_Estructura ")
            Else
                sbSQL.Append(" FROM estructura_documental ")
            End If

            sbSQL.Append("WHERE  estructura_documental.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")

            ' Zero or a negative id skips the document filter. For example, iIdDocumento = 0
            ' returns the structures of every document in the expediente.
            If iIdDocumento > 0 Then

                sbSQL.Append("AND estructura_documental.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")

            End If
            ' Sorting by absolute value mixes negative and positive ids by magnitude: ids 3, -1,
            ' 2, -4 come back as -1, 2, 3, -4.
            sbSQL.Append(" order by abs(estructura_documental.id_estructura) ")
            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmd

        Catch exc As Exception

            If dbCmd IsNot Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    ' Nombre:               cmdSelectEstructuraDocumentalParaCertificado
    ' 
    ' Descripción:          Crea un comando de selección de la estructura de un expediente.
    '
    ' Parámetros Entrada:   Id. de expediente y documento.
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Friend Function dbCmdSelectEstructuraDocumentalParaCertificado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder(313)
            ' Uses the same columns, ActivarTraza branches and filters as
            ' dbCmdSelectEstructuraDocumental, including the skipped document filter when
            ' iIdDocumento is zero or less. Only the ORDER BY differs.
            sbSQL.Append("SELECT distinct estructura_documental.id_estructura  as id_estructura, estructura_documental.id_estructura_padre as id_estructura_padre, estructura_documental.id_documentacion as id_documentacion, estructura_documental.id_tipo_estructura as id_tipo_estructura")

            sbSQL.Append(", estructura_documental.titulo  as titulo, estructura_documental.fecha_final as fecha_final, estructura_documental.envio_completo as envio_completo, estructura_documental.fecha_inicial as fecha_inicial,estructura_documental.id_documento as id_documento, estructura_documental.id_grupo_documental as id_grupo_documental, abs(estructura_documental.id_estructura) as abs_id_estructura ")
            If ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                sbSQL.Append(" ,estructura_documental.importada_version_procedencia as importada_version_procedencia, estructura_documental.orden as orden, estructura_documental.id_Estructura_original as id_Estructura_original,estructura_documental.id_fase as id_fase ")
                sbSQL.Append(" ,estructura_documental.id_Estructura_original_en_entrega_actual as id_Estructura_original_en_entrega_actual,Estructura_Documental_1.Titulo as Titulo_Estructura_Original,Estructura_Documental_1.Fecha_Inicial as Fecha_Inicial_Estructura_Original, Estructura_Documental.sello_background ")
            End If
            If ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                sbSQL.Append(" FROM estructura_documental LEFT JOIN Estructura_Documental AS Estructura_Documental_1 ON estructura_documental.Id_Estructura_Original = Estructura_Documental_1.Id_Estructura ")
            Else
                sbSQL.Append(" FROM estructura_documental ")
            End If

            sbSQL.Append("WHERE  estructura_documental.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")

            If iIdDocumento > 0 Then

                sbSQL.Append("AND estructura_documental.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")

            End If
            ' Groups siblings under their parent and sorts each group by title. Children of parent
            ' 5 titled "B" and "A" come back as "A", "B", after all children of parent 4.
            sbSQL.Append(" order by estructura_documental.id_estructura_padre,estructura_documental.titulo ")
            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmd

        Catch exc As Exception

            If dbCmd IsNot Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    ' Nombre:               cmdSelectUnaEstructura
    ' 
    ' Descripción:          Crea un comando de selección de una estructura
    '
    ' Parámetros Entrada:   Id. de la estructura.
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Friend Function dbCmdSelectUnaEstructura(ByVal iIdEstructura As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder(313)
            ' Returns at most one row when id_estructura is unique. The id itself is not among the
            ' columns, and ActivarTraza adds nothing here.
            sbSQL.Append("SELECT id_estructura_padre , id_documentacion , id_tipo_estructura ")
            sbSQL.Append(", titulo , fecha_final , envio_completo ")
            sbSQL.Append("FROM estructura_documental ")

            sbSQL.Append("WHERE id_estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmd

        Catch exc As Exception

            If dbCmd IsNot Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    ' Nombre:               cmdSelectEstructurasHijas
    ' 
    ' Descripción:          Crea un comando de selección de estructuras hijas.
    '
    ' Parámetros Entrada:   Id. de la estructura padre
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Friend Function dbCmdSelectEstructurasHijas(ByVal iIdEstructuraPadre As Integer, ByVal bSoloCarpetas As Boolean) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder(313)
            ' Returns the same columns whatever ActivarTraza says. id_expediente, id_documento and
            ' id_grupo_documental are included alongside the tree fields.
            sbSQL.Append("SELECT id_expediente , id_documento , id_estructura , id_estructura_padre , id_documentacion , id_tipo_estructura ")
            sbSQL.Append(", titulo , fecha_final , envio_completo , id_grupo_documental  ")
            sbSQL.Append("FROM estructura_documental ")

            ' Roots have a NULL id_estructura_padre, and "= value" is never true for NULL, so this
            ' command can never return roots.
            sbSQL.Append("WHERE id_estructura_padre = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraPadre) & " ")

            If bSoloCarpetas Then

                ' With bSoloCarpetas set, only the folder, document and table types pass, and
                ' children of any other type are left out. The three enum members are concatenated
                ' directly into the IN list.
                sbSQL.Append(" And id_tipo_estructura in (" & eTbTipoEstructura.Tipo_Carpeta & "," & eTbTipoEstructura.Tipo_Documento & "," & eTbTipoEstructura.Tipo_Tabla & ")")

            End If
            ' Without Constantes.TORNERA no ORDER BY is added, and rows come in
            ' whatever order the database returns them.
            If Constantes.TORNERA Then
                ' With negative children -7 and -12 under a negative parent, DESC returns -7 then
                ' -12, the same order that sorting by absolute value would give. With positive
                ' children 7 and 12, the ascending branch returns 7 then 12.
                If iIdEstructuraPadre < 0 Then
                    sbSQL.Append(" order by id_estructura DESC")
                Else
                    sbSQL.Append(" order by id_estructura")
                End If
            End If
            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmd

        Catch exc As Exception

            If dbCmd IsNot Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    ' Nombre:               cmdSelectEstructurasHijasSinFase
    ' 
    ' Descripción:          Crea un comando de selección de estructuras hijas sin fase.
    '
    ' Parámetros Entrada:   Id. de la estructura padre
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Friend Function dbCmdSelectEstructurasHijasSinFase(ByVal iIdEstructuraPadre As Integer, ByVal bSoloCarpetas As Boolean) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder(313)
            ' id_estructura and fecha_final are qualified because tp_fases_estructura_documental,
            ' joined below, also has id_Estructura and fecha_final, which would make the bare
            ' names ambiguous.
            sbSQL.Append("SELECT id_expediente , id_documento , estructura_documental.id_estructura , estructura_documental.id_estructura_padre , id_documentacion , id_tipo_estructura ")
            sbSQL.Append(", titulo , estructura_documental.fecha_final , envio_completo ")
            If ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                sbSQL.Append(" ,importada_version_procedencia, orden, id_Estructura_original,id_fase ")
            End If
            ' The outer join keeps structures that have no phase row; the phase columns of those
            ' rows come back NULL.
            sbSQL.Append(" FROM (estructura_documental left outer join tp_fases_estructura_documental on estructura_documental.id_estructura=tp_fases_estructura_documental.id_Estructura) ")

            sbSQL.Append("WHERE estructura_documental.id_estructura_padre = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraPadre) & " ")

            If bSoloCarpetas Then

                sbSQL.Append(" And id_tipo_estructura in (" & eTbTipoEstructura.Tipo_Carpeta & "," & eTbTipoEstructura.Tipo_Documento & "," & eTbTipoEstructura.Tipo_Tabla & ")")

            End If
            ' A child is kept only when Id_Fase is NULL and the joined phase row has no end date.
            ' A child with no phase row at all passes the fecha_final test, because the outer join
            ' leaves that column NULL.
            sbSQL.Append(" And Id_Fase is null ")
            sbSQL.Append(" And tp_fases_estructura_documental.fecha_final is null ")
            ' Without Constantes.TORNERA no ORDER BY is added. A negative parent
            ' lists its children in descending id order, and any other parent lists them in
            ' ascending order.
            If Constantes.TORNERA Then
                If iIdEstructuraPadre < 0 Then
                    sbSQL.Append(" order by estructura_documental.id_estructura DESC")
                Else
                    sbSQL.Append(" order by estructura_documental.id_estructura")
                End If
            End If
            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmd

        Catch exc As Exception

            If dbCmd IsNot Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    ' Nombre:               cmdSelectIdEstructuraUltimaEntregaAVisar
    ' 
    ' Descripción:          Recupera el ID de la estructura raíz de la última entrega
    '                       que puede ser visualizada.
    '                       (Utilizado por el Visor).
    '
    ' Parámetros Entrada:   Id. de expediente y documento.
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Friend Function dbCmdSelectIdEstructuraUltimaEntregaAVisar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder(313)
            ' Takes the root structures (no parent) of the expediente and document, sorts them
            ' newest Fecha_Inicial first, and keeps only the first. The result is one id or an
            ' empty result. If two roots share the latest date, the database decides which one
            ' comes back.
            sbSQL.Append("SELECT TOP 1 Id_Estructura ")
            sbSQL.Append("FROM Estructura_Documental ")
            sbSQL.Append("WHERE (Id_Estructura_Padre is null) ")
            sbSQL.Append("AND (Id_Expediente = ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & ") ")
            ' Unlike the listing selects, the document id is always applied here, so 0 matches
            ' only rows whose Id_Documento is 0.
            sbSQL.Append("AND (Id_Documento = ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & ") ")
            sbSQL.Append("ORDER BY Fecha_Inicial Desc")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmd

        Catch exc As Exception

            If dbCmd IsNot Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    ' Nombre:               cmdSelectArchivosDeEstructurasAVisar
    ' 
    ' Descripción:          Recupera los archivos de la última entrega que puede ser 
    '                       visualizada.
    '                       (Utilizado por el Visor).
    '
    '
    ' Parámetros Entrada:   Id. de la estructura raíz de la última entrega.
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Friend Function dbCmdSelectArchivosDeEstructurasAVisar(ByVal iIdEstructuraUltimaEntrega As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder(500)
            ' Expects the id returned by dbCmdSelectIdEstructuraUltimaEntregaAVisar. ED1 is
            ' another alias of the same table standing for ED's parent. ED1 must be a child of
            ' that root and ED a child of ED1, so only files linked to structures exactly two
            ' levels below the root come back. Files linked to the root or to its direct children
            ' are not returned.
            sbSQL.Append("SELECT A.Ruta, A.Id_Archivo, EDA.Fecha_Final,ED.id_documentacion,A.id_estatus_verificado ")

            sbSQL.Append("FROM Estructura_Documental ED ")

            sbSQL.Append("INNER JOIN Estructura_Documental ED1 ON ")
            sbSQL.Append("ED.Id_Estructura_Padre = ED1.Id_Estructura ")

            sbSQL.Append("INNER JOIN Estructura_Documental_Archivos EDA ON ")
            sbSQL.Append("ED.Id_Estructura = EDA.Id_Estructura ")

            sbSQL.Append("INNER JOIN Archivos A ON ")
            sbSQL.Append("EDA.Id_Archivo = A.Id_Archivo ")

            sbSQL.Append("WHERE (ED1.Id_Estructura_Padre = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraUltimaEntrega) & " ) ")
            ' Closed structures, those with a Fecha_Final, are dropped. The link's own
            ' EDA.Fecha_Final is only returned, not filtered, so closed links still appear and the
            ' caller has to check that column.
            sbSQL.Append("AND (ED.Fecha_Final is null) ")
            ' CStr(-1) yields the text -1. A comparison with NULL is never true, so structures
            ' whose id_documentacion is NULL are excluded as well as those equal to -1.
            sbSQL.Append("AND (ED.id_documentacion<>" & CStr(-1) & ") ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmd

        Catch exc As Exception

            If dbCmd IsNot Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    ' Nombre:               cmdSelectArchivosDeEstructuras
    ' 
    ' Descripción:          Recupera los archivos relacionados con un documento.
    '
    ' Parámetros Entrada:   Id. del expediente y del documento.
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Friend Function dbCmdSelectArchivosDeEstructuras(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder(313)
            ' Returns one row per link between a structure of the document and a file, so a file
            ' linked to two structures appears twice. Open and closed links and structures all
            ' come back; eda.fecha_inicial and eda.fecha_final let the caller tell them apart.
            sbSQL.Append("SELECT eda.id_archivo , eda.id_estructura , eda.fecha_final, a.ruta, a.id_estado_informatico, ")
            sbSQL.Append("a.id_tipo_archivo, a.id_estatus_verificado, eda.fecha_inicial, ")
            sbSQL.Append("a.id_entrada_archivo, a.id_formato, a.usuario_validacion, a.fecha_validacion, a.id_elemento_firmado, ed.id_documento ")

            sbSQL.Append("FROM (estructura_documental ed ")
            sbSQL.Append("INNER JOIN estructura_documental_archivos eda ")
            sbSQL.Append("ON ed.id_estructura = eda.id_estructura) ")
            sbSQL.Append("INNER JOIN archivos a ")
            sbSQL.Append("ON eda.id_archivo = a.id_archivo ")

            ' Both ids are always applied, so there is no "all documents" case for 0 as there is
            ' in dbCmdSelectEstructuraDocumental.
            sbSQL.Append("WHERE ed.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " AND ")
            sbSQL.Append("ed.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmd

        Catch exc As Exception

            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    ' Nombre:               cmdSelectArchivosDeEstructuras
    ' 
    ' Descripción:          Recupera el archivo según su id.
    '
    ' Parámetros Entrada:   Id. del archivo.
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Friend Function dbCmdSelectArchivosDeEstructuras(ByVal iIdArchivo As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder(313)
            ' Finds the file through all its structure links, so a file linked to several
            ' structures gives one row per link, each with that structure's expediente, document,
            ' parent and title. Both joins are inner, so a file that has no row in
            ' estructura_documental_archivos returns nothing even though it exists in Archivos.
            sbSQL.Append("SELECT eda.id_archivo , eda.id_estructura , eda.fecha_final, a.ruta, a.id_estado_informatico, ")
            sbSQL.Append("a.id_tipo_archivo, a.id_estatus_verificado, ")
            sbSQL.Append("a.id_entrada_archivo, a.id_formato, a.usuario_validacion, a.fecha_validacion, ")
            sbSQL.Append("a.id_elemento_firmado,ed.id_expediente,ed.id_documento,ed.id_documento,ed.id_estructura_padre,ed.titulo ")
            ' With ActivarTraza on, the structure's orden and importada_version_procedencia are
            ' added. The trailing space keeps them apart from the FROM that follows.
            If ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                sbSQL.Append(" ,ed.orden, ed.importada_version_procedencia ")
            End If
            sbSQL.Append("FROM (estructura_documental ed ")
            sbSQL.Append("INNER JOIN estructura_documental_archivos eda ")
            sbSQL.Append("ON ed.id_estructura = eda.id_estructura) ")
            sbSQL.Append("INNER JOIN archivos a ")
            sbSQL.Append("ON eda.id_archivo = a.id_archivo ")


            sbSQL.Append("WHERE a.id_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmd

        Catch exc As Exception

            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    ' Nombre:               cmdSelectCertificadosDeFirmaActuales
    ' 
    ' Descripción:          Crea un comando de selección de los datos de los certificados
    '                       de firma.
    '
    ' Parámetros Entrada:   Id. de expediente y documento.
    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Friend Function dbCmdSelectCertificadosDeFirmaActuales(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            ' The joins run from the document's structures to the file link, file, signed element,
            ' signature instance, certificate, entity and person. All of them are inner joins, so
            ' an unsigned file, or a certificate whose entity has no person row, adds no row. Each
            ' signature instance gives one row per matching person row.
            sbSQL = New StringBuilder(882)

            ' NombreCA, CA and the three *EnArchivo columns are constants rather than table
            ' values, so every row carries the same values there. With the + operator, a NULL
            ' Apellido2 generally makes the whole Nombre NULL.
            sbSQL.Append(" SELECT (Nombre+ ' ' + Apellido1+ ' ' +Apellido2) as Nombre,Nif ,'ENTIDAD EMISORA EJEMPLO' AS NombreCA,numero_serie as NumeroSerie,1 as CA,Instancias_Firmas.Id_Elemento_Firmado as IdElementoFirmado, Instancias_Firmas.Id_Certificado, certificados.id_entidad as IdEntidad, '' as NombreEnArchivo,  '' as NifEnArchivo,  '' as NombreCaEnArchivo, instancias_firmas.ultima_modificacion_Fecha as FechaFirma  ")
            sbSQL.Append(" FROM (DATOS_ENTIDADES_Entidades INNER JOIN (Certificados INNER JOIN ((Elementos_Firmados INNER JOIN ")
            sbSQL.Append(" (Archivos INNER JOIN (Estructura_Documental INNER JOIN Estructura_Documental_Archivos ON Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura) ")
            sbSQL.Append(" ON Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo) ON Elementos_Firmados.Id_Elemento_Firmado = Archivos.Id_Elemento_Firmado) ")
            sbSQL.Append(" INNER JOIN Instancias_Firmas ON Elementos_Firmados.Id_Elemento_Firmado = Instancias_Firmas.Id_Elemento_Firmado) ")
            sbSQL.Append(" ON Certificados.Id_Certificado = Instancias_Firmas.Id_Certificado) ON DATOS_ENTIDADES_Entidades.Id_Entidad = Certificados.Id_Entidad) ")
            sbSQL.Append(" INNER JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")
            ' Only the expediente and document ids filter the rows. No date or state condition is
            ' applied, so signatures on files from closed links or closed structures are included
            ' as well.
            sbSQL.Append("WHERE ( estructura_documental.id_expediente = ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSQL.Append(" ) ")

            sbSQL.Append("AND ( estructura_documental.id_documento = ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbSQL.Append(" ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmd

        Catch exc As Exception

            If dbCmd IsNot Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function

#End Region
End Module
