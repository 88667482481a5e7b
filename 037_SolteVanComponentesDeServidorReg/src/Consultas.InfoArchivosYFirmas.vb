' Builds, but does not run, the SQL commands for the "DBCentral" database that read and update
' files, their signature instances, document-structure folders and physical-documentation records.
' Each dbCmd function writes its statement in a StringBuilder, embeds values in the SQL text
' (mostly through the connection's QueryLiteral formatters), and returns the IDbCommand from
' NewCommand, which the caller then executes and disposes. Comma-separated id lists pass through
' ListaIdsSql, which parses each id as an integer before it reaches the text. Audit columns from
' Databases.Audit are added to the insert and the audit update only when IsAuditColumnsPresent is
' true. Many of the selects keep only rows whose Fecha_Final is null.
Imports System.Text
Imports Generic
Imports System.Web
Imports System.Web.HttpServerUtility
Imports SolteVan.ComponentesDeServidor
Imports System.Web.HttpContext

Partial Public Module Consultas

    ''' <summary>
    ''' Builds an UPDATE on Archivos that sets only the audit columns for every file id in the
    ''' table's Id_Archivo column. The table must have that column. The return value is declared as
    ''' Object but holds the IDbCommand, or Nothing if creation fails before assignment.
    ''' </summary>
    Public Function dbCmdUpdateAuditoriaArchivos(ByVal dTableArchivos As System.Data.DataTable, ByVal oAuditValues() As Object) As Object
        Dim sql As StringBuilder
        Dim oCmd As System.Data.IDbCommand = Nothing
        Dim SqlIN As StringBuilder
        Try
            sql = New StringBuilder(300)
            SqlIN = New StringBuilder(300)
            Dim sAuditColumnValues As String = ""
            If Databases.Audit.IsAuditColumnsPresent = True Then
                ' The audit helper turns oAuditValues into the column = value assignments that
                ' make up the whole Set clause.
                sAuditColumnValues = Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If
            sAuditColumnValues = sAuditColumnValues.Remove(0, 1)

            Dim nRowCount = dTableArchivos.Rows.Count
            SqlIN.Append("( ")
            Dim iRow As Integer
            ' Writes each id with StringBuilder.Append(Object), so the cell's own ToString text
            ' goes into the list. A separator follows every row except the last. For three rows
            ' with ids 5, 8 and 9 the list becomes "( 5, 8, 9 )".
            For iRow = 0 To nRowCount - 1
                SqlIN.Append(dTableArchivos.Rows(iRow).Item("Id_Archivo"))
                If dTableArchivos.Rows.Count > 1 And iRow < nRowCount - 1 Then SqlIN.Append(", ")
            Next
            SqlIN.Append(" )")

            sql.Append("UPDATE Archivos ")
            sql.Append("Set " & sAuditColumnValues & " ")
            ' The IN list is used only when there is at least one row.
            If nRowCount > 0 Then
                sql.Append("WHERE Id_Archivo In " & SqlIN.ToString)
            Else 'como ya hay control antes de llama a esta funcion que el dtable no venga vacio, esto no deberia ocurrir.
                ' A predicate that is never true, so the statement still parses and updates no
                ' rows.
                sql.Append("WHERE  1=0 ")
            End If

            ' Ownership of the command passes to the caller, which has to execute and dispose it.
            oCmd = Databases.Database.Item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            ' Disposes a command that was already created so that a failed build does not leave it
            ' open. The error is written to the log file, and LogSavedException tells callers it
            ' has already been logged.
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sql = Nothing
            SqlIN = Nothing
        End Try

        Return oCmd
    End Function

    ''' <summary>
    ''' Selects a single file's path, protection data (Proteccion, CVE, Fecha_CVE), document, visa
    ''' date, title type and dossier code. Every join is INNER, so a file with no
    ''' Archivos_Proteccion row or no structure/document link returns no rows. The Concellos query
    ''' instead uses a LEFT OUTER JOIN for protection.
    ''' </summary>
    Public Function dbCmdSelectInfoArchivo(ByVal iIdArchivo As Integer) As IDbCommand
        Dim oSbSql As StringBuilder
        Try
            oSbSql = New StringBuilder
            oSbSql.Append("Select a.Id_Archivo, a.Ruta, ap.Proteccion, ap.CVE, ap.Fecha_CVE, Documentos.Fecha_Visado, Documentos.Id_Documento, Expedientes.Expediente_Codigo, Documentos.Id_Tipo_Documento_Titulo, Expedientes.Id_Expediente ")
            oSbSql.Append("FROM Archivos a ")
            oSbSql.Append("INNER JOIN Archivos_Proteccion ap On ap.Id_Archivo = a.Id_Archivo ")
            oSbSql.Append("INNER JOIN Estructura_Documental_Archivos On a.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo ")
            oSbSql.Append("INNER JOIN Estructura_Documental On Estructura_Documental_Archivos.Id_Estructura = Estructura_Documental.Id_Estructura ")
            oSbSql.Append("INNER JOIN Documentos On Estructura_Documental.Id_Expediente = Documentos.Id_Expediente And Estructura_Documental.Id_Documento = Documentos.Id_Documento ")
            oSbSql.Append("INNER JOIN Expedientes On Documentos.Id_Expediente = Expedientes.Id_Expediente ")
            ' The integer id is rendered through the connection's QueryLiteral.FromNumber, the
            ' same way as the other numeric values in this module.
            oSbSql.Append("WHERE a.Id_Archivo = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo))

            dbCmdSelectInfoArchivo = Databases.Database.Item("DBCentral").NewCommand(oSbSql.ToString)

        Catch ex As Exception
            ' The function name serves as the return variable here. It is disposed and cleared if
            ' an exception occurs after it has been set.
            If dbCmdSelectInfoArchivo IsNot Nothing Then
                dbCmdSelectInfoArchivo.Dispose()
                dbCmdSelectInfoArchivo = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            oSbSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists, for every open structure whose parent is in the given id list, each attached file
    ''' together with its open signature instances. Each signature row carries the signer's names,
    ''' NIF, current colegiado id and the certifying entity's description. Because the joins are
    ''' INNER, files with no current signature and signers with no ARQ_Colegiados or
    ''' DATOS_ENTIDADES_Personas row are left out.
    ''' </summary>
    Public Function dbCmdSelectFirmasEstructuras(ByVal sIdEstructurasPadre As String) As IDbCommand
        Dim oSbSql As StringBuilder
        Try
            oSbSql = New StringBuilder
            oSbSql.Append("SELECT Estructura_Documental.Id_Estructura, Estructura_Documental.Id_Estructura_Padre, Estructura_Documental.Id_Documentacion, Estructura_Documental.Id_Tipo_Estructura, ")
            oSbSql.Append("Estructura_Documental.Titulo, Estructura_Documental.orden, instancias_Nuevas_firmas.Id_Entidad, instancias_Nuevas_firmas.Id_Entidad_Certificadora, ")
            oSbSql.Append("instancias_Nuevas_firmas.Numero_Serie, TIPOS_Entidades_Certificadoras.Descripcion, Archivos.Id_Archivo, Archivos.Ruta, ARQ_Colegiados.Id_Colegiado_Actual, ")
            oSbSql.Append("DATOS_ENTIDADES_Personas.Nombre, DATOS_ENTIDADES_Personas.Apellido1, DATOS_ENTIDADES_Personas.Apellido2, DATOS_ENTIDADES_Entidades.NIF ")
            oSbSql.Append("FROM (((Archivos INNER JOIN (Estructura_Documental INNER JOIN Estructura_Documental_Archivos ON Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura) ON ")
            oSbSql.Append("Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo) INNER JOIN instancias_Nuevas_firmas ON Archivos.Id_Elemento_Firmado = instancias_Nuevas_firmas.Id_Elemento_Firmado) ")
            oSbSql.Append("INNER JOIN ((DATOS_ENTIDADES_Entidades INNER JOIN ARQ_Colegiados ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad) INNER JOIN DATOS_ENTIDADES_Personas ")
            oSbSql.Append("ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad) ON instancias_Nuevas_firmas.Id_Entidad = ARQ_Colegiados.Id_Entidad) INNER JOIN ")
            oSbSql.Append("TIPOS_Entidades_Certificadoras ON instancias_Nuevas_firmas.Id_Entidad_Certificadora = TIPOS_Entidades_Certificadoras.Id_Entidad_Certificadora ")
            ' sIdEstructurasPadre may come with or without surrounding parentheses. A non-numeric
            ' entry makes ListaIdsSql throw, and the catch block logs that error.
            oSbSql.Append("WHERE (((Estructura_Documental.Id_Estructura_Padre) In " & ListaIdsSql(sIdEstructurasPadre))
            ' Both the structure and the signature instance must still be open (null Fecha_Final).
            ' Closed versions of either are ignored.
            oSbSql.Append(") AND ((Estructura_Documental.Fecha_Final) Is Null) AND (Instancias_Nuevas_Firmas.Fecha_Final IS NULL))")


            dbCmdSelectFirmasEstructuras = Databases.Database.Item("DBCentral").NewCommand(oSbSql.ToString)

        Catch ex As Exception
            If dbCmdSelectFirmasEstructuras IsNot Nothing Then
                dbCmdSelectFirmasEstructuras.Dispose()
                dbCmdSelectFirmasEstructuras = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            oSbSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the open signature instances of one file, reached through the file's
    ''' Id_Elemento_Firmado. A file whose Id_Elemento_Firmado matches no instance yields no rows.
    ''' </summary>
    Public Function dbCmdSelectFirmasArchivo(ByVal iIdArchivo As Integer) As IDbCommand
        Dim oSbSql As StringBuilder
        Try
            oSbSql = New StringBuilder
            oSbSql.Append("SELECT Instancias_Nuevas_Firmas.Id_Elemento_Firmado, Instancias_Nuevas_Firmas.Numero_Serie, Instancias_Nuevas_Firmas.Id_Entidad,Instancias_Nuevas_Firmas.Id_Entidad_Certificadora ")
            oSbSql.Append("FROM Archivos INNER JOIN Instancias_Nuevas_Firmas ON Archivos.Id_Elemento_Firmado = Instancias_Nuevas_Firmas.Id_Elemento_Firmado ")
            oSbSql.Append("WHERE (((Archivos.Id_Archivo)= " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & ") AND (Instancias_Nuevas_Firmas.Fecha_Final IS NULL))")


            dbCmdSelectFirmasArchivo = Databases.Database.Item("DBCentral").NewCommand(oSbSql.ToString)

        Catch ex As Exception
            If dbCmdSelectFirmasArchivo IsNot Nothing Then
                dbCmdSelectFirmasArchivo.Dispose()
                dbCmdSelectFirmasArchivo = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            oSbSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the open folder structures of one document within a delivery, together with their
    ''' documental-group settings (order, attachment and unsigned-file permissions, homogeneous
    ''' signing, level) and the documentation type's image resource.
    ''' </summary>
    Public Function dbCmdSelectEstructurasTipoCarpeta(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntrega As Integer) As IDbCommand
        Dim oSbSql As StringBuilder
        Try
            oSbSql = New StringBuilder
            oSbSql.Append("SELECT TIPOS_Grupos_Documentales_Documentacion.Orden, TIPOS_Grupos_Documentales_Documentacion.Permite_Anexar_Archivos, ")
            oSbSql.Append(" TIPOS_Grupos_Documentales_Documentacion.Firma_Homogenea, ")
            oSbSql.Append("TIPOS_Grupos_Documentales_Documentacion.Nivel_Documentacion, TIPOS_Grupos_Documentales_Documentacion.Permitir_Archivos_No_Firmados, Estructura_Documental.Id_Estructura, ")
            oSbSql.Append("Estructura_Documental.Id_Expediente, Estructura_Documental.Id_Documento, Estructura_Documental.Id_Estructura_Padre, Estructura_Documental.Id_Documentacion, ")
            oSbSql.Append("Estructura_Documental.Id_Tipo_Estructura, Estructura_Documental.Titulo, Estructura_Documental.envio_completo, Estructura_Documental.Fecha_Inicial, Estructura_Documental.Fecha_Final, ")
            oSbSql.Append("Estructura_Documental.Ultima_Modificacion_Fecha, Estructura_Documental.Ultima_Modificacion_Usuario, Estructura_Documental.Importada_Version_Procedencia, ")
            oSbSql.Append("Estructura_Documental.Id_Estructura_Original, Estructura_Documental.orden, Estructura_Documental.Id_Fase, Estructura_Documental.Id_Grupo_documental, ")
            oSbSql.Append("Estructura_Documental.Id_Estructura_Original_en_entrega_actual, TIPOS_Documentacion.Recurso_Imagen ")
            oSbSql.Append("FROM ((TIPOS_Grupos_Documentales_Documentacion INNER JOIN TIPOS_Documentacion ON ")
            oSbSql.Append("TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion = TIPOS_Documentacion.Id_Documentacion) INNER JOIN Estructura_Documental ON ")
            oSbSql.Append("(TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion = Estructura_Documental.Id_Documentacion) AND ")
            ' The self-join to the parent structure is INNER, so a structure is returned only if
            ' its parent row exists, in either branch of the WHERE.
            oSbSql.Append("(TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental = Estructura_Documental.Id_Grupo_documental)) INNER JOIN Estructura_Documental AS Estructura_Documental_Padre ON ")
            oSbSql.Append("Estructura_Documental.Id_Estructura_Padre = Estructura_Documental_Padre.Id_Estructura ")
            ' The WHERE has two OR branches with the same expediente, document and open-structure
            ' checks. The first matches structures directly under iIdEntrega. The second matches
            ' structures whose parent sits directly under iIdEntrega. With delivery 10, structure
            ' 11 (parent 10) matches the first branch and 12 (parent 11) the second, while 13
            ' (parent 12) matches neither.
            oSbSql.Append("WHERE (((Estructura_Documental.Id_Expediente) = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSbSql.Append(" ) AND ((Estructura_Documental.Id_Documento) = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oSbSql.Append(" ) AND ((Estructura_Documental.Id_Estructura_Padre) = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntrega))
            oSbSql.Append(" ) AND ((Estructura_Documental.Fecha_Final) Is Null)) OR (((Estructura_Documental.Id_Expediente) = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSbSql.Append(" ) AND ((Estructura_Documental.Id_Documento) = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' In the second branch only the child's Fecha_Final is checked, not that of the
            ' intermediate parent.
            oSbSql.Append(" ) AND ((Estructura_Documental.Fecha_Final) Is Null) AND ((Estructura_Documental_Padre.Id_Estructura_Padre) = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntrega))
            oSbSql.Append(" ))")


            dbCmdSelectEstructurasTipoCarpeta = Databases.Database.Item("DBCentral").NewCommand(oSbSql.ToString)

        Catch ex As Exception
            If dbCmdSelectEstructurasTipoCarpeta IsNot Nothing Then
                dbCmdSelectEstructurasTipoCarpeta.Dispose()
                dbCmdSelectEstructurasTipoCarpeta = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            oSbSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Finds the id of the open structure of one documentation type directly under the given
    ''' delivery structure. If more than one is open, every match is returned and the caller
    ''' chooses.
    ''' </summary>
    Friend Function dbCmdSelectIdEstructuraDocumentalDeIdDocumentacionEnUltimaEntrega(iIdEstructuraUltimaEntrega As Integer, _
                                                                             iIdDocumentacion As Integer) As System.Data.IDbCommand
        Dim sbSQL As StringBuilder
        Try
            sbSQL = New StringBuilder(297)
            sbSQL.Append(" Select    Estructura_Documental.Id_Estructura ")
            sbSQL.Append(" FROM     Estructura_Documental  ")
            ' The integers are written with ToString rather than QueryLiteral, unlike the other
            ' builders.
            sbSQL.Append(" WHERE Id_estructura_padre = " & iIdEstructuraUltimaEntrega.ToString & "")
            sbSQL.Append(" And Id_documentacion = " & iIdDocumentacion.ToString & "")
            sbSQL.Append(" And Fecha_final Is null ")

            dbCmdSelectIdEstructuraDocumentalDeIdDocumentacionEnUltimaEntrega = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If dbCmdSelectIdEstructuraDocumentalDeIdDocumentacionEnUltimaEntrega IsNot Nothing Then
                dbCmdSelectIdEstructuraDocumentalDeIdDocumentacionEnUltimaEntrega.Dispose()
                dbCmdSelectIdEstructuraDocumentalDeIdDocumentacionEnUltimaEntrega = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns every column of the open structures whose direct parent is iIdEstructuraPadre.
    ''' Deeper descendants are not included.
    ''' </summary>
    Friend Function dbCmdSelectEstructuraDocumentalDeIdEstructuraPadre(iIdEstructuraPadre As Integer) As System.Data.IDbCommand
        Dim sbSQL As StringBuilder
        Try
            sbSQL = New StringBuilder(297)
            sbSQL.Append(" Select    Estructura_Documental.* ")
            sbSQL.Append(" FROM     Estructura_Documental  ")
            sbSQL.Append(" WHERE Id_estructura_padre = " & iIdEstructuraPadre.ToString & "")
            sbSQL.Append(" And Fecha_final Is null ")

            dbCmdSelectEstructuraDocumentalDeIdEstructuraPadre = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If dbCmdSelectEstructuraDocumentalDeIdEstructuraPadre IsNot Nothing Then
                dbCmdSelectEstructuraDocumentalDeIdEstructuraPadre.Dispose()
                dbCmdSelectEstructuraDocumentalDeIdEstructuraPadre = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' For a list of file ids, returns each file's path, the document title, the parent folder's
    ''' name, the grandparent's documentation id and name, and any CVE data. All names are taken in
    ''' language id 2.
    ''' </summary>
    Friend Function dbCmdSelectInfoArchivosParaConcellos(sIdsArchivo As String) As System.Data.IDbCommand
        Dim sbSQL As StringBuilder
        Try
            sbSQL = New StringBuilder
            ' DISTINCT collapses identical rows produced by the joins, such as a folder-name row
            ' matching more than once.
            sbSQL.Append(" Select DISTINCT Archivos.Id_Archivo, Archivos.Ruta, TIPOS_Documentos_Titulos_Idiomas.Nombre As Titulo, Tipos_Documentacion_Padre.Nombre As Carpeta_Padre, Estructura_Documental_Padre_Padre.Id_Documentacion, cve, Fecha_Cve,  ")
            ' The grandparent folder's name comes from a scalar subquery. It yields null when no
            ' name exists in language 2, whereas missing title or parent names remove the row
            ' through the INNER joins.
            sbSQL.Append("   (SELECT        Nombre  From TIPOS_Documentacion_Idiomas Where (Id_Documentacion = Estructura_Documental_Padre_Padre.Id_Documentacion) And (Id_Idioma = 2)) As Carpeta_Padre_Padre ")
            sbSQL.Append("  From Estructura_Documental As Estructura_Documental_Padre_Padre INNER Join ")
            sbSQL.Append(" Archivos INNER Join ")
            sbSQL.Append(" Estructura_Documental_Archivos On Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo INNER Join ")
            sbSQL.Append(" Estructura_Documental On Estructura_Documental_Archivos.Id_Estructura = Estructura_Documental.Id_Estructura INNER Join ")
            sbSQL.Append(" Documentos On Estructura_Documental.Id_Expediente = Documentos.Id_Expediente And Estructura_Documental.Id_Expediente = Documentos.Id_Expediente And ")
            sbSQL.Append(" Estructura_Documental.Id_Documento = Documentos.Id_Documento And Estructura_Documental.Id_Documento = Documentos.Id_Documento INNER Join ")
            sbSQL.Append(" TIPOS_Documentos_Titulos_Idiomas On Documentos.Id_Tipo_Documento_Titulo = TIPOS_Documentos_Titulos_Idiomas.Id_Tipo_Documento_Titulo INNER Join ")
            sbSQL.Append(" Estructura_Documental As Estructura_Documental_Padre On Estructura_Documental.Id_Estructura_Padre = Estructura_Documental_Padre.Id_Estructura INNER Join ")
            ' This trailing ON closes the first join in the FROM: it links the grandparent alias
            ' to the parent's Id_Estructura_Padre after all the inner joins are built.
            sbSQL.Append(" TIPOS_Documentacion_Idiomas As Tipos_Documentacion_Padre On Estructura_Documental_Padre.Id_Documentacion = Tipos_Documentacion_Padre.Id_Documentacion On  ")
            sbSQL.Append(" Estructura_Documental_Padre_Padre.Id_Estructura = Estructura_Documental_Padre.Id_Estructura_Padre ")
            ' LEFT OUTER join, so files without a protection row still appear, with null cve and
            ' Fecha_Cve.
            sbSQL.Append(" Left OUTER JOIN  Archivos_Proteccion ON Archivos.Id_Archivo = Archivos_Proteccion.Id_Archivo ")
            sbSQL.Append(" WHERE  archivos.Id_Archivo In " & ListaIdsSql(sIdsArchivo) & " And (TIPOS_Documentos_Titulos_Idiomas.Id_Idioma = 2) And (Tipos_Documentacion_Padre.Id_Idioma = 2)  ")
            dbCmdSelectInfoArchivosParaConcellos = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            If dbCmdSelectInfoArchivosParaConcellos IsNot Nothing Then
                dbCmdSelectInfoArchivosParaConcellos.Dispose()
                dbCmdSelectInfoArchivosParaConcellos = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Normalizes a comma-separated id string into a SQL IN list. It drops one pair of surrounding
    ''' parentheses, skips blank pieces, parses each remaining piece as an invariant-culture Integer
    ''' and writes it with FromNumber. For " (3, 7,,12) " the pieces are "3", " 7", "" and "12": the
    ''' blank one is skipped and the other three are joined with ", " inside "( " and " )". An empty
    ''' or all-blank list gives the two parentheses with nothing between them, and a non-numeric
    ''' piece throws FormatException to the caller.
    ''' </summary>
    Private Function ListaIdsSql(ByVal sLista As String) As String
        Dim sInterior As String = sLista.Trim()
        ' Parentheses are stripped only when both are present. A single unmatched one stays and
        ' later makes Integer.Parse fail.
        If sInterior.StartsWith("(") AndAlso sInterior.EndsWith(")") Then
            sInterior = sInterior.Substring(1, sInterior.Length - 2)
        End If
        Dim sbLista As New StringBuilder("( ")
        Dim bPrimero As Boolean = True
        For Each sId As String In sInterior.Split(","c)
            If sId.Trim().Length > 0 Then
                If Not bPrimero Then sbLista.Append(", ")
                sbLista.Append(Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(Integer.Parse(sId.Trim(), System.Globalization.CultureInfo.InvariantCulture)))
                bPrimero = False
            End If
        Next
        sbLista.Append(" )")
        Return sbLista.ToString
    End Function

    ''' <summary>
    ''' Builds an UPDATE that points one file at a signed element and also writes the audit columns
    ''' named in sAuditInsertInto, using the values in sAuditInsertValues.
    ''' </summary>
    Friend Function dbCmdUpdateIdElementoFirmadoArchivo(iIdArchivo As Integer, _
                                                        ByVal iIdElementoFirmado As Integer, _
                                                        ByVal sAuditInsertInto As String, _
                                                        ByVal sAuditInsertValues As String) As System.Data.IDbCommand

        Dim sbSQL As StringBuilder
        Try
            sbSQL = New StringBuilder(325)

            ' Both strings must list the same number of comma-separated entries in the same order,
            ' because column i is paired with value i.
            Dim arrInsertInto() As String = sAuditInsertInto.Split(",")
            Dim arrlInsertValues() As String = sAuditInsertValues.Split(",")


            sbSQL.Append("UPDATE archivos Set id_elemento_firmado = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")
            If arrInsertInto.Length > 0 Then

                ' Index 0 is skipped, so the text before the first comma of each string is never
                ' used. For ",A,B" and ",1,2" this appends ", A = 1 , B = 2 ".
                For i = 1 To arrInsertInto.Length - 1
                    sbSQL.Append(", " & arrInsertInto.GetValue(i) & " = " & arrlInsertValues.GetValue(i) & " ")
                Next
            End If
            ' The update is limited to a single file id.
            sbSQL.Append("WHERE id_archivo = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " ")

            dbCmdUpdateIdElementoFirmadoArchivo = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If dbCmdUpdateIdElementoFirmadoArchivo IsNot Nothing Then
                dbCmdUpdateIdElementoFirmadoArchivo.Dispose()
                dbCmdUpdateIdElementoFirmadoArchivo = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the open physical-documentation records of a dossier, with the documentation name,
    ''' delegation, entry and visa dates, observations, and the documental group's stamp type,
    ''' epigraph, certificate title and certificate flag.
    ''' </summary>
    Friend Function dbCmdSelectDatosDocumentacionFisica(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdDocumento As Integer, _
                                                        ByVal iIdIdioma As Integer) As IDbCommand
        Dim oSbSql As StringBuilder
        Try
            oSbSql = New StringBuilder

            oSbSql.Append("Select Documentos_Documentacion_Fisica.Id_Documentacion_Fisica, Expedientes.Expediente_Codigo As 'Exp', Documentos_Documentacion_Fisica.Id_Expediente, Documentos_Documentacion_Fisica.Id_Documento AS Doc, ")
            oSbSql.Append("Documentos_Documentacion_Fisica.Id_Documentacion, TIPOS_Documentacion_Idiomas.Nombre AS Documentacion, Documentos_Documentacion_Fisica.Id_Delegacion, ")
            ' REPLACE removes that literal prefix from the delegation's organism name wherever it
            ' occurs, and leaves other names unchanged.
            oSbSql.Append("REPLACE(DATOS_ENTIDADES_Organismos.Nombre,'DELEGACION DE ','') AS Delegacion, Documentos_Documentacion_Fisica.Fecha_Entrada, Documentos.Fecha_Visado, ")
            oSbSql.Append("Documentos_Documentacion_Fisica.Observaciones, Documentos.Id_Tipo_Documento_Titulo, Documentos_Documentacion_Fisica.Id_Grupo_Documental, ")
            oSbSql.Append("TIPOS_Grupos_Documentales_Documentacion.Id_Tipo_Sello, TIPOS_Grupos_Documentales_Documentacion_Idiomas.Epigrafe, TIPOS_Grupos_Documentales_Documentacion_Idiomas.Titulo_Certificado, ")
            oSbSql.Append("TIPOS_Grupos_Documentales_Documentacion.Mostrar_En_Certificado ")
            oSbSql.Append("FROM DATOS_ENTIDADES_Colegios_Delegaciones INNER JOIN ")
            oSbSql.Append("DATOS_ENTIDADES_Organismos INNER JOIN ")
            oSbSql.Append("DATOS_ENTIDADES_Entidades ON DATOS_ENTIDADES_Organismos.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad ON ")
            oSbSql.Append("DATOS_ENTIDADES_Colegios_Delegaciones.Id_Entidad_Delegacion = DATOS_ENTIDADES_Organismos.Id_Entidad INNER JOIN ")
            oSbSql.Append("Expedientes INNER JOIN TIPOS_Documentacion INNER JOIN ")
            oSbSql.Append("Documentos_Documentacion_Fisica ON TIPOS_Documentacion.Id_Documentacion = Documentos_Documentacion_Fisica.Id_Documentacion ON ")
            oSbSql.Append("Expedientes.Id_Expediente = Documentos_Documentacion_Fisica.Id_Expediente INNER JOIN ")
            oSbSql.Append("TIPOS_Documentacion_Idiomas ON TIPOS_Documentacion.Id_Documentacion = TIPOS_Documentacion_Idiomas.Id_Documentacion ON ")
            oSbSql.Append("DATOS_ENTIDADES_Entidades.Id_Entidad = Documentos_Documentacion_Fisica.Id_Delegacion INNER JOIN ")
            oSbSql.Append("Documentos ON Documentos_Documentacion_Fisica.Id_Expediente = Documentos.Id_Expediente AND ")
            oSbSql.Append("Documentos_Documentacion_Fisica.Id_Documento = Documentos.Id_Documento INNER JOIN ")
            oSbSql.Append("TIPOS_Grupos_Documentales_Documentacion ON Documentos_Documentacion_Fisica.Id_Grupo_Documental = TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental AND ")
            oSbSql.Append("Documentos_Documentacion_Fisica.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion INNER JOIN ")
            oSbSql.Append("TIPOS_Grupos_Documentales_Documentacion_Idiomas ON TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental = TIPOS_Grupos_Documentales_Documentacion_Idiomas.Id_Grupo_Documental AND ")
            oSbSql.Append("TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion_Idiomas.Id_Documentacion ")
            oSbSql.Append("WHERE Documentos_Documentacion_Fisica.Id_Expediente = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' Passing -1 as iIdDocumento drops the document filter, so records of every document
            ' in the dossier are returned.
            If Not iIdDocumento = -1 Then
                oSbSql.Append(" AND Documentos_Documentacion_Fisica.Id_Documento = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            End If
            ' The same language id filters both name tables. A language missing in either table
            ' removes the record, because both joins are INNER.
            oSbSql.Append(" AND TIPOS_Documentacion_Idiomas.Id_Idioma = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            oSbSql.Append(" AND TIPOS_Grupos_Documentales_Documentacion_Idiomas.Id_Idioma = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            oSbSql.Append(" AND Documentos_Documentacion_Fisica.Fecha_Final IS NULL")
            ' Sorted by document id descending, so the highest Id_Documento comes first.
            oSbSql.Append(" ORDER BY Documentos_Documentacion_Fisica.Id_Documento DESC")
            dbCmdSelectDatosDocumentacionFisica = Databases.Database.Item("DBCentral").NewCommand(oSbSql.ToString)
        Catch ex As Exception
            If dbCmdSelectDatosDocumentacionFisica IsNot Nothing Then
                dbCmdSelectDatosDocumentacionFisica.Dispose()
                dbCmdSelectDatosDocumentacionFisica = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            oSbSql = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds an INSERT for one physical-documentation record. The caller supplies its id in
    ''' iIdDocumentacionFisica, and the audit columns are appended when present.
    ''' </summary>
    Friend Function dbCmdInsertDatosDocumentacionFisica(ByVal iIdDocumentacionFisica As Integer, _
                                                        ByVal iIdExpediente As Integer, _
                                                        ByVal iIdDocumento As Integer, _
                                                        ByVal iIdGrupoDocumental As Integer, _
                                                        ByVal iIdDocumentacion As Integer, _
                                                        ByVal iIdDelegacion As Integer, _
                                                        ByVal dtFechaEntrada As Date, _
                                                        ByVal sObservaciones As String, _
                                                        ByVal oAuditValues() As Object) As IDbCommand
        Dim oSbSql As StringBuilder
        Try
            oSbSql = New StringBuilder
            Dim sAuditInsertInto As String = "" 'Campos de Auditoria
            Dim sAuditInsertValues As String = "" 'Campos de Auditoria 
            If Databases.Audit.IsAuditColumnsPresent = True Then
                ' The audit column list and the audit value list must come from the same
                ' configuration, so that their counts and order match.
                sAuditInsertInto = Databases.Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditInsertValues = Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            oSbSql.Append("INSERT INTO Documentos_Documentacion_Fisica (Id_Documentacion_Fisica, Id_Expediente, Id_Documento, Id_Grupo_Documental, Id_Documentacion, ")
            ' Nothing is inserted between Observaciones and the audit column list, or between the
            ' observations literal and the audit values. For the statement to be valid, each
            ' non-empty audit string has to supply its own leading comma.
            oSbSql.Append("Id_Delegacion, Fecha_Entrada, Observaciones " & sAuditInsertInto)
            oSbSql.Append(") VALUES ( " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumentacionFisica) & " ")
            oSbSql.Append(", " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            oSbSql.Append(", " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            oSbSql.Append(", " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdGrupoDocumental) & " ")
            oSbSql.Append(", " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumentacion) & " ")
            oSbSql.Append(", " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion) & " ")
            ' The entry date and the observations text go through the date and string QueryLiteral
            ' formatters, which render them as SQL literals for this connection.
            oSbSql.Append(", " & Databases.Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntrada) & " ")
            oSbSql.Append(", " & Databases.Database.Item("DBCentral").QueryLiteral.FromString(sObservaciones))
            oSbSql.Append(" " & sAuditInsertValues)
            oSbSql.Append(") ")
            dbCmdInsertDatosDocumentacionFisica = Databases.Database.Item("DBCentral").NewCommand(oSbSql.ToString)
        Catch ex As Exception
            If dbCmdInsertDatosDocumentacionFisica IsNot Nothing Then
                dbCmdInsertDatosDocumentacionFisica.Dispose()
                dbCmdInsertDatosDocumentacionFisica = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            oSbSql = Nothing
        End Try
    End Function


End Module
