' Builds ready-to-use IDbCommand objects against the DBCentral database for professional works and
' what hangs off them: their expedientes, documents, branches, versions, document structures,
' files and signers. It also builds a few updates, deletes and one insert that act on versions,
' branches and structure actions. Each builder concatenates SQL in a StringBuilder. Single values
' go through DBCentral's QueryLiteral helper, while id lists and table names go through the two
' private validators at the end of the module, which reject any character outside a small allowed
' set. Every builder ends with the same failure path: the exception is written with
' LogServer.SaveErrorInLogFile and replaced by a LogSavedException. The SQL text is not fixed,
' because two selects read the ActivarTraza app setting and the update and the insert consult the
' Audit helper for optional audit columns.
Imports SolteVan.ComponentesDeServidor
Imports Generic.Databases
Imports Generic.Log.Server
Imports System.Text
Imports System.Configuration

Partial Public Module Consultas

#Region "FUNCIÓN PARA ACTUALIZAR DOCUMENTO CON ID_VERSION_PROC"
    ''' <summary>
    ''' Builds an UPDATE that sets Id_Version_Procedencia on the documentos row keyed by expediente
    ''' and document id. Unlike most builders here, it assigns the command to the function name and
    ''' returns it after the Try block rather than from inside it.
    ''' </summary>
    Friend Function dbCmdUpdateDocumentoIdVersionProcedencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdVersionProcedencia As Integer, ByVal oAuditValues() As Object) As IDbCommand
        Dim sAuditUpdate As String = ""
        Dim oSql As Text.StringBuilder

        Try
            ' When the Audit helper reports no audit columns, sAuditUpdate stays empty and the
            ' statement only changes Id_Version_Procedencia. Otherwise the fragment is built from
            ' oAuditValues, whose expected shape is defined by the Audit helper.
            If Audit.IsAuditColumnsPresent = True Then
                sAuditUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            ' 766 is only the initial capacity; the builder grows past it if the audit fragment
            ' makes the text longer.
            oSql = New StringBuilder(766)
            oSql.Append("UPDATE documentos SET Id_Version_Procedencia = ")
            ' The ids are rendered through DBCentral's QueryLiteral.FromNumber rather than with
            ' ToString, and the two WHERE keys below are handled the same way.
            oSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdVersionProcedencia))

            ' The audit fragment is spliced between the SET value and the WHERE clause, so
            ' whatever the Audit helper returns must be valid SQL in that position. With no audit
            ' columns this step adds just two spaces.
            oSql.Append(String.Concat(" ", sAuditUpdate))
            oSql.Append(" ")

            oSql.Append("WHERE id_expediente = ")
            oSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSql.Append(" AND id_documento = ")
            oSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))


            dbCmdUpdateDocumentoIdVersionProcedencia = Database("DBCentral").NewCommand(oSql.ToString)


        Catch ex As Exception
            ' If the return variable already holds a command when an error occurs, it is disposed
            ' and then cleared, so the caller never receives a partly built command.
            If Not dbCmdUpdateDocumentoIdVersionProcedencia Is Nothing Then dbCmdUpdateDocumentoIdVersionProcedencia.Dispose()
            dbCmdUpdateDocumentoIdVersionProcedencia = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            ' The original exception has already been written to the log file, so callers get a
            ' LogSavedException instead of the original type. The same pattern closes every
            ' builder in this module.
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try

        Return dbCmdUpdateDocumentoIdVersionProcedencia
    End Function
#End Region

#Region "RECUPERAR DATOS DE UN TRABAJO PROFESIONAL"
    ''' <summary>
    ''' Recupera los datos de un trabajo profesional a partir de su código
    ''' </summary>
    ''' <param name="sCodigoTrabajoProfesional">Código del trabajo profesional</param>
    ''' <returns>Consulta preparada</returns>
    Public Function dbCmdSelectTrabajoProfesional(ByVal sCodigoTrabajoProfesional As String) As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try
            oSql = New StringBuilder
            ' Looks the work up by its code through QueryLiteral.FromString and keeps only the row
            ' whose Fecha_Final is NULL, so a closed work returns nothing.
            oSql.Append("SELECT * ")
            oSql.Append("FROM TP_Trabajos_Profesionales ")
            oSql.Append("WHERE codigo_Trabajo_Profesional = ")
            oSql.Append(Database("DBCentral").QueryLiteral.FromString(sCodigoTrabajoProfesional))
            oSql.Append(" AND Fecha_Final IS NULL ")

            ' Returns from inside the Try; the Finally block still runs and clears oSql.
            Return Database("DBCentral").NewCommand(oSql.ToString)


        Catch ex As Exception
            If Not dbCmdSelectTrabajoProfesional Is Nothing Then dbCmdSelectTrabajoProfesional.Dispose()
            dbCmdSelectTrabajoProfesional = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Recupera los datos de un trabajo profesional a partir del identificador de expediente
    ''' </summary>
    ''' <param name="iIdExpediente">identificador de expediente</param>
    ''' <returns>Consulta preparada</returns>
    Public Function dbCmdSelectTrabajoProfesional(ByVal iIdExpediente As Integer) As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try
            oSql = New StringBuilder
            ' This overload of the same name selects by expediente instead of code. It reaches the
            ' work through the TP_Trabajos_Profesionales_Expedientes link table and returns only
            ' the tp columns.
            oSql.Append("SELECT tp.* ")
            oSql.Append("FROM TP_Trabajos_Profesionales tp ")
            oSql.Append("INNER JOIN TP_Trabajos_Profesionales_Expedientes tpe ON tpe.Id_Trabajo_profesional = tp.Id_Trabajo_Profesional ")
            oSql.Append("WHERE tpe.Id_Expediente = ")
            oSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' Both the work and its link must be open. An expediente whose link was closed returns
            ' no row, even if the work itself is still open.
            oSql.Append(" AND tp.Fecha_Final IS NULL AND tpe.Fecha_Final IS NULL ")

            Return Database("DBCentral").NewCommand(oSql.ToString)
        Catch ex As Exception
            If Not dbCmdSelectTrabajoProfesional Is Nothing Then dbCmdSelectTrabajoProfesional.Dispose()
            dbCmdSelectTrabajoProfesional = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function
#End Region

#Region "OBTENER LOS EXPEDIENTES QUE COMPONEN UN TRABAJO PROFESIONAL"
    Public Function dbCmdSelectExpedientesTrabajoProfesional(ByVal iIdTrabajoProfesional As Integer) As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try
            ' Returns the link rows of one work with no Fecha_Final filter, so closed links are
            ' included, sorted ascending by Id_Expediente.
            oSql = New StringBuilder
            oSql.Append("SELECT * ")
            oSql.Append("FROM TP_Trabajos_Profesionales_Expedientes ")
            oSql.Append("WHERE id_Trabajo_Profesional = ")
            oSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdTrabajoProfesional))
            oSql.Append(" ORDER BY Id_Expediente ASC ")

            Return Database("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception
            If Not dbCmdSelectExpedientesTrabajoProfesional Is Nothing Then dbCmdSelectExpedientesTrabajoProfesional.Dispose()
            dbCmdSelectExpedientesTrabajoProfesional = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function
#End Region

#Region "OBTENER LA LISTA DE EXPEDIENTE RELACIONADOS CON EL TRABAJO"
    Friend Function dbCmdSelectExpedientes(ByVal sIdsExpedientes As String) As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try
            oSql = New StringBuilder
            oSql.Append("SELECT * ")
            oSql.Append("FROM expedientes ")
            ' This builder adds the parentheses around the list itself, so sIdsExpedientes must be
            ' a bare comma list such as "3,17,42". A null list passes validation, but calling
            ' ToString on it throws, which ends in LogSavedException.
            oSql.Append(String.Concat("WHERE id_expediente IN (", ValidarListaIdsConsulta(sIdsExpedientes).ToString, ")"))
            oSql.Append(" ORDER BY Id_Expediente ASC")

            Return Database("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception
            If Not dbCmdSelectExpedientes Is Nothing Then dbCmdSelectExpedientes.Dispose()
            dbCmdSelectExpedientes = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function
#End Region

#Region "OBTENER LA LISTA DE DOCUMENTOS RELACIONADOS CON EL TRABAJO"
    Friend Function dbCmdSelectDocumentos(ByVal sIdsExpedientes As String) As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try
            oSql = New StringBuilder
            ' Selects the per-document fields of the listed expedientes plus the
            ' Visible_Administracion flag of each document's title type.
            oSql.Append("SELECT d.Id_Expediente, d.Id_Documento, d.Titulo, d.Titulo_Complementario, d.Fecha_Visado, d.Id_Tipo_Documento_Titulo, d.Id_Tratamiento_Formato, td.Visible_Administracion ")
            ' When the ActivarTraza setting converts to 1, the select list gains d.id_tipo_rama;
            ' any other number leaves it out. A value CDbl cannot convert throws and is reported
            ' through the Catch. The leading comma is needed because the column follows the last
            ' one already listed.
            If CDbl(ConfigurationSettings.AppSettings.Get("ActivarTraza")) = 1 Then
                oSql.Append(" ,d.id_tipo_rama ")
            End If
            oSql.Append("FROM Documentos d ")
            ' The INNER JOIN drops any document whose Id_Tipo_Documento_Titulo has no match in
            ' Tipos_Documentos_Titulos.
            oSql.Append("INNER JOIN Tipos_Documentos_Titulos td ON td.Id_Tipo_Documento_Titulo = d.Id_Tipo_Documento_Titulo ")
            ' Unlike dbCmdSelectExpedientes, the list is appended straight after IN, so the
            ' caller's string must carry its own parentheses, for example "(3,17)". The validator
            ' allows parentheses, so that form passes.
            oSql.Append(String.Concat("WHERE d.id_expediente IN ", ValidarListaIdsConsulta(sIdsExpedientes).ToString))

            Return Database("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception
            If Not dbCmdSelectDocumentos Is Nothing Then dbCmdSelectDocumentos.Dispose()
            dbCmdSelectDocumentos = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function
#End Region

#Region "OBTENER LAS RAMAS DE LOS DOCUMENTOS RELACIONADO CON EL TRABAJO"
    Friend Function dbCmdSelectDocumentosRamas(ByVal sIdsExpedientes As String, ByVal iIdDocumentoPedido As Integer) As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try
            oSql = New StringBuilder
            ' Lists the branch links of documents in the given expedientes, together with each
            ' branch's number and type from TP_Ramas.
            oSql.Append("SELECT rd.Id_Rama, r.numero_Rama, r.Id_Tipo_Rama, rd.Id_Expediente, rd.Id_Documento ")
            oSql.Append("FROM TP_Ramas_Documentos rd ")
            oSql.Append("INNER JOIN TP_Ramas r ON r.Id_Rama = rd.Id_Rama ")
            ' As in dbCmdSelectDocumentos, the caller supplies the parentheses around the list.
            oSql.Append(String.Concat("WHERE rd.id_expediente IN ", ValidarListaIdsConsulta(sIdsExpedientes).ToString))
            ' Both the document-branch link and the branch itself must be open; closing either one
            ' hides the pair.
            oSql.Append(" AND rd.fecha_final is null ")
            oSql.Append(" AND r.fecha_final is null ")
            ' Only a positive iIdDocumentoPedido narrows the result to one document; 0 or any
            ' negative value keeps every document of the listed expedientes. The integer is
            ' appended with ToString directly, not through QueryLiteral.
            If iIdDocumentoPedido > 0 Then oSql.Append(String.Concat(" AND rd.id_documento = ", iIdDocumentoPedido.ToString) & "")

            Return Database("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception
            If Not dbCmdSelectDocumentosRamas Is Nothing Then dbCmdSelectDocumentosRamas.Dispose()
            dbCmdSelectDocumentosRamas = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function
#End Region

#Region "OBTENER LAS VERSIONES DE LOS DOCUMENTOS RELACIONADOS CON EL ENVÍO"
    Friend Function dbCmdSelectDocumentosVersionesEstructuraDocumentalArchivos(ByVal sIdsExpedientes As String, Optional ByVal iIdDocumento As Integer = 0) As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try
            oSql = New StringBuilder
            ' Returns one row per document structure node of the given expedientes, with its
            ' version, attached file, protection data, group settings and parent's
            ' Id_Documentacion. DISTINCT collapses rows that the Instancias_Nuevas_Firmas join
            ' would repeat once per matching signature instance, since none of that table's
            ' columns are selected.
            oSql.Append("SELECT distinct Estructura_Documental.Id_Expediente, Estructura_Documental.Id_Documento, TP_Versiones.Id_Version, TP_Versiones.Id_Rama, ")
            oSql.Append("TP_Versiones.Version, TP_Versiones.Numero_Version, TP_Versiones.Alias, TP_Versiones.Id_Version_Procedencia, ")
            oSql.Append("TP_Versiones.Fecha_Consolidacion, TP_Versiones.Sin_Efecto, TP_Versiones.Id_Expediente_Genera_Version, ")
            oSql.Append("TP_Versiones.Id_Documento_Genera_Version, TP_Versiones.Codigo_Envio, TP_Versiones.Fecha_Final, Estructura_Documental.Id_Estructura, ")
            oSql.Append("Estructura_Documental.Id_Estructura_Padre, Estructura_Documental.Id_Documentacion, Estructura_Documental.Id_Tipo_Estructura, ")
            oSql.Append("Estructura_Documental.Titulo, Estructura_Documental.Fecha_Final AS Fecha_Final_Est_Doc,")
            oSql.Append("Archivos.Id_Archivo, Archivos.Ruta, Archivos_Proteccion.Proteccion, Archivos_Proteccion.CVE, Archivos_Proteccion.Fecha_CVE, Estructura_Documental.Orden, ")
            oSql.Append(" TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental, TIPOS_Grupos_Documentales_Documentacion.Permite_Anexar_Archivos, TIPOS_Grupos_Documentales_Documentacion.Nivel_Documentacion, ")
            oSql.Append(" TIPOS_Grupos_Documentales_Documentacion.Permitir_Archivos_No_Firmados, TIPOS_Grupos_Documentales_Documentacion.Archivo_Requerido, TIPOS_Grupos_Documentales_Documentacion.Carpeta_Contraida, ")
            oSql.Append(" TIPOS_Grupos_Documentales_Documentacion.Orden as Orden_Documentacion , Estructura_Documental_Padre.Id_Documentacion as Id_Documentacion_Padre")

            ' With ActivarTraza equal to 1, three more structure columns are appended. One of them
            ' is Estructura_Documental.Orden, which is already in the list above.
            If CDbl(ConfigurationSettings.AppSettings.Get("ActivarTraza")) = 1 Then
                oSql.Append(" ,Estructura_Documental.Orden, Estructura_Documental.Id_Estructura_Original, Estructura_Documental.Importada_Version_Procedencia ")
            End If

            ' The FROM clause uses nested join syntax: each "X INNER JOIN Y ON … ON …" pair is
            ' joined first, and the result is then outer-joined to the structure.
            ' Estructura_Documental therefore drives the query, and the RIGHT OUTER joins at the
            ' top keep every structure row whether or not it has a file, protection data or a
            ' signature.
            oSql.Append(" From Instancias_Nuevas_Firmas RIGHT OUTER Join ")
            oSql.Append(" Archivos_Proteccion RIGHT OUTER Join ")
            oSql.Append(" Estructura_Documental LEFT OUTER Join ")
            oSql.Append(" Estructura_Documental As Estructura_Documental_Padre On Estructura_Documental.Id_Estructura_Padre = Estructura_Documental_Padre.Id_Estructura LEFT OUTER Join ")
            oSql.Append(" Estructura_Documental_Archivos INNER Join ")
            ' A file appears only when both the Estructura_Documental_Archivos link and the
            ' Archivos row exist; otherwise that structure's file columns are NULL.
            oSql.Append(" Archivos On Estructura_Documental_Archivos.Id_Archivo = Archivos.Id_Archivo On Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura LEFT OUTER Join ")
            ' Versions likewise come in only when both the TP_Versiones_Estructura_Documental link
            ' and the TP_Versiones row exist.
            oSql.Append(" TP_Versiones INNER Join ")
            oSql.Append(" TP_Versiones_Estructura_Documental On TP_Versiones.Id_Version = TP_Versiones_Estructura_Documental.Id_Version On  ")
            oSql.Append(" Estructura_Documental.Id_Estructura = TP_Versiones_Estructura_Documental.Id_Estructura LEFT OUTER JOIN ")
            oSql.Append(" TIPOS_Grupos_Documentales_Documentacion On Estructura_Documental.Id_Grupo_documental = TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental And  ")
            oSql.Append(" Estructura_Documental.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion On Archivos_Proteccion.Id_Archivo = Archivos.Id_Archivo On  ")
            oSql.Append(" Instancias_Nuevas_Firmas.Id_Elemento_Firmado = Archivos.Id_Elemento_Firmado ")

            ' The caller supplies the parentheses around the expediente list, as in the other IN
            ' filters that follow dbCmdSelectExpedientes.
            oSql.Append(String.Concat("WHERE Estructura_Documental.Id_Expediente In ", ValidarListaIdsConsulta(sIdsExpedientes).ToString))
            ' Because TP_Versiones is outer-joined, a structure with no version has NULL in
            ' TP_Versiones.Fecha_Final and still passes this filter.
            oSql.Append(" And TP_Versiones.Fecha_Final Is NULL And Estructura_Documental.Fecha_Final Is NULL ")     ' Nos quedamos sólo con lo no eliminado
            ' Same convention as dbCmdSelectDocumentosRamas: 0 (the default) or a negative id
            ' returns all documents.
            If iIdDocumento > 0 Then oSql.Append(String.Concat(" AND Estructura_Documental.Id_documento = ", iIdDocumento.ToString) & "")

            Return Database("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception
            If Not dbCmdSelectDocumentosVersionesEstructuraDocumentalArchivos Is Nothing Then dbCmdSelectDocumentosVersionesEstructuraDocumentalArchivos.Dispose()
            dbCmdSelectDocumentosVersionesEstructuraDocumentalArchivos = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function
#End Region

#Region "OBTENER LOS COLEGIADOS FIRMANTES DE LOS EXPEDIENTES"
    Friend Function dbCmdSelectDocumentosColegiados(ByVal sIdsExpedientes As String) As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try
            oSql = New StringBuilder
            ' Returns one row per signer link in Documentos_Colegiados for the listed expedientes,
            ' with no Fecha_Final filter. The INNER JOINs drop links whose colegiado or entity row
            ' is missing.
            oSql.Append("SELECT Expedientes.Id_Expediente, Documentos_Colegiados.Id_Documento, ARQ_Colegiados.Id_Colegiado, DATOS_ENTIDADES_Entidades.NIF, ")
            ' COALESCE prefers the organisation name. For entities without a
            ' DATOS_ENTIDADES_Organismos row, it falls back to the person's name built as
            ' "Apellido1 Apellido2, Nombre".
            oSql.Append("COALESCE (DATOS_ENTIDADES_Organismos.Nombre, ")
            oSql.Append("DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 + ', ' + DATOS_ENTIDADES_Personas.Nombre) AS Nombre ")
            oSql.Append("FROM Expedientes INNER JOIN ")
            oSql.Append("Documentos_Colegiados ON Expedientes.Id_Expediente = Documentos_Colegiados.Id_Expediente INNER JOIN ")
            oSql.Append("ARQ_Colegiados ON Documentos_Colegiados.Id_Colegiado = ARQ_Colegiados.Id_Colegiado INNER JOIN ")
            oSql.Append("DATOS_ENTIDADES_Entidades ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER JOIN ")
            oSql.Append("DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad LEFT OUTER JOIN ")
            oSql.Append("DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")

            ' The caller supplies the parenthesised list, as in dbCmdSelectDocumentos.
            oSql.Append(String.Concat("WHERE Expedientes.Id_Expediente IN ", ValidarListaIdsConsulta(sIdsExpedientes).ToString))

            Return Database("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception
            If Not dbCmdSelectDocumentosColegiados Is Nothing Then dbCmdSelectDocumentosColegiados.Dispose()
            dbCmdSelectDocumentosColegiados = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function
#End Region

#Region "RECUPERAR EL CÓDIGO DE TRABAJO PROFESIONAL A PARTIR DEL CÓDIGO DE ENVÍO"
    ''' <summary>
    ''' Recupera los datos de un trabajo profesional a partir del código de versión (Codigo_Envio)
    ''' </summary>
    ''' <param name="sCodigoEnvio">Código de envío de la versión</param>
    ''' <returns>Consulta preparada</returns>
    Friend Function dbCmdSelectTrabajoProfesionalFromCodigoEnvio(ByVal sCodigoEnvio As String) As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try
            oSql = New StringBuilder
            ' Walks from a version's Codigo_Envio up through its branch to the owning work and
            ' returns only the work's code. No Fecha_Final filter applies, so closed versions and
            ' branches still resolve.
            oSql.Append("SELECT Codigo_Trabajo_Profesional ")
            oSql.Append("FROM TP_Trabajos_Profesionales INNER JOIN ")
            oSql.Append("TP_Ramas ON TP_Trabajos_Profesionales.Id_Trabajo_Profesional = TP_Ramas.Id_Trabajo_Profesional INNER JOIN ")
            oSql.Append("TP_Versiones ON TP_Ramas.Id_Rama = TP_Versiones.Id_Rama ")
            oSql.Append(String.Concat("WHERE TP_Versiones.Codigo_Envio = ", Database("DBCentral").QueryLiteral.FromString(sCodigoEnvio)))

            Return Database("DBCentral").NewCommand(oSql.ToString)


        Catch ex As Exception
            If Not dbCmdSelectTrabajoProfesionalFromCodigoEnvio Is Nothing Then dbCmdSelectTrabajoProfesionalFromCodigoEnvio.Dispose()
            dbCmdSelectTrabajoProfesionalFromCodigoEnvio = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function
#End Region

#Region "RECUPERAR EL CÓDIGO DE TRABAJO PROFESIONAL A PARTIR DE UN CÓDIGO DE EXPEDIENTE"
    ''' <summary>
    ''' Recupera los datos de un trabajo profesional a partir del código de expediente (Expediente_Codigo)
    ''' </summary>
    ''' <param name="sCodigoExpediente">Código del expediente</param>
    ''' <returns>Consulta preparada</returns>
    Friend Function dbCmdSelectTrabajoProfesionalFromCodigoExpediente(ByVal sCodigoExpediente As String) As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try
            oSql = New StringBuilder
            ' Resolves a work code from an Expediente_Codigo through the work-expediente link
            ' table. Closed links are not filtered, so an expediente with several link rows
            ' returns one code per link.
            oSql.Append("SELECT Codigo_Trabajo_Profesional ")
            oSql.Append("FROM TP_Trabajos_Profesionales_Expedientes INNER JOIN ")
            oSql.Append("Expedientes ON TP_Trabajos_Profesionales_Expedientes.Id_Expediente = Expedientes.Id_Expediente INNER JOIN ")
            oSql.Append("TP_Trabajos_Profesionales ON TP_Trabajos_Profesionales_Expedientes.Id_Trabajo_Profesional = TP_Trabajos_Profesionales.Id_Trabajo_Profesional ")
            oSql.Append(String.Concat("WHERE Expedientes.Expediente_Codigo = ", Database("DBCentral").QueryLiteral.FromString(sCodigoExpediente)))

            Return Database("DBCentral").NewCommand(oSql.ToString)


        Catch ex As Exception
            If Not dbCmdSelectTrabajoProfesionalFromCodigoExpediente Is Nothing Then dbCmdSelectTrabajoProfesionalFromCodigoExpediente.Dispose()
            dbCmdSelectTrabajoProfesionalFromCodigoExpediente = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function
#End Region

#Region "SELECT RUTA_ARCHIVO"
    ''' <summary>
    ''' Retorna la ruta de un archivo identificado por su Id_Archivo
    ''' </summary>
    ''' <remarks>
    ''' La ruta retornada no tiene en cuenta si el archivo está protegido o no 
    ''' (tiene antepuesto o no "PROT_" en el nombre de archivo)
    ''' </remarks>
    Friend Function dbCmdSelectRutaArchivo(ByVal iIdArchivo As Integer) As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try
            oSql = New StringBuilder
            ' Returns only the Ruta column for one file id. An unknown id gives an empty result
            ' set rather than an error.
            oSql.Append("SELECT Ruta ")
            oSql.Append("FROM Archivos ")
            oSql.Append(String.Concat("WHERE Id_Archivo = ", Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo)))

            Return Database("DBCentral").NewCommand(oSql.ToString())
        Catch ex As Exception
            If Not dbCmdSelectRutaArchivo Is Nothing Then dbCmdSelectRutaArchivo.Dispose()
            dbCmdSelectRutaArchivo = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function
#End Region

#Region "SELECT Id_Archivo"
    ''' <summary>
    ''' Retorna el identificador del archivo de una estructura documental 
    ''' </summary>
    ''' <param name="iIdEstructura">Identificador de la estructura documental</param>
    ''' <returns>Consulta preparada</returns>
    Friend Function dbCmdSelectIdArchivoDeEstructuraDocumental(ByVal iIdEstructura As Integer) As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try
            oSql = New StringBuilder(297)
            oSql.Append("Select id_archivo ")
            oSql.Append("FROM Estructura_Documental ")
            oSql.Append("INNER JOIN Estructura_Documental_Archivos On ")
            oSql.Append("Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura ")
            ' Only file links without Fecha_final count. A structure whose file links are all
            ' closed returns no row, and one with several open links returns one row per link.
            oSql.Append("WHERE Estructura_Documental_Archivos.Fecha_final Is null And Estructura_Documental.Id_estructura = ")
            oSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdEstructura))

            Return Database("DBCentral").NewCommand(oSql.ToString)
        Catch ex As Exception
            If dbCmdSelectIdArchivoDeEstructuraDocumental IsNot Nothing Then
                dbCmdSelectIdArchivoDeEstructuraDocumental.Dispose()
                dbCmdSelectIdArchivoDeEstructuraDocumental = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function
#End Region

#Region "SELECT Id_Elemento_Firmado"
    ''' <summary>
    ''' Retorna el identificador del elemento_firmado de un archivo
    ''' </summary>
    ''' <param name="iIdArchivo">Identificador del archivo</param>
    ''' <returns>Consulta preparada</returns>
    Friend Function dbCmdSelectIdElementoFirmadoDeArchivo(ByVal iIdArchivo As Integer) As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try
            oSql = New StringBuilder(297)
            ' Reads Id_Elemento_Firmado from Archivos, the same column that joins a file to
            ' Instancias_Nuevas_Firmas in the version query above.
            oSql.Append("Select id_elemento_firmado ")
            oSql.Append("FROM Archivos ")
            oSql.Append("WHERE Archivos.id_archivo = ")
            oSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo))

            Return Database("DBCentral").NewCommand(oSql.ToString)
        Catch ex As Exception
            If dbCmdSelectIdElementoFirmadoDeArchivo IsNot Nothing Then
                dbCmdSelectIdElementoFirmadoDeArchivo.Dispose()
                dbCmdSelectIdElementoFirmadoDeArchivo = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function
#End Region

#Region "SELECT Id_Estructura"
    ''' <summary>
    ''' Retorna el identificador de la estructura documental de un archivo
    ''' </summary>
    ''' <param name="iIdArchivo">Identificador del archivo</param>
    ''' <returns>Consulta preparada</returns>
    Friend Function dbCmdSelectIdEstructuraDeArchivo(ByVal iIdArchivo As Integer) As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try
            oSql = New StringBuilder(297)
            oSql.Append("Select  Estructura_Documental.Id_Estructura ")
            oSql.Append("FROM Estructura_Documental ")
            oSql.Append("INNER JOIN Estructura_Documental_Archivos On ")
            oSql.Append("Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura ")
            ' This is the reverse of dbCmdSelectIdArchivoDeEstructuraDocumental: it uses the same
            ' join and the same open-link filter, but is keyed on the file instead of the
            ' structure.
            oSql.Append("WHERE Estructura_Documental_Archivos.Fecha_final Is null And Estructura_Documental_Archivos.Id_archivo = ")
            oSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo))

            Return Database("DBCentral").NewCommand(oSql.ToString)
        Catch ex As Exception
            If dbCmdSelectIdEstructuraDeArchivo IsNot Nothing Then
                dbCmdSelectIdEstructuraDeArchivo.Dispose()
                dbCmdSelectIdEstructuraDeArchivo = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function
#End Region

#Region "ELIMINAR de Hist_Documentos"
    ''' <summary>
    ''' Elimina las versiones de documentos
    ''' </summary>
    ''' <param name="iIdVersion">Identificador de la versión de documento</param>
    ''' <returns>Consulta preparada</returns>
    Friend Function dbCmdDeleteGenericoVersion(ByVal iIdVersion As Integer, ByVal sNombreTabla As String) As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try
            oSql = New StringBuilder(300)
            ' The table name cannot be passed as a literal, so ValidarNombreTablaConsulta checks
            ' it. Its ArgumentException is caught below and becomes LogSavedException. The
            ' statement removes every row of that table with the given Id_version.
            oSql.Append(String.Concat("Delete From ", ValidarNombreTablaConsulta(sNombreTabla), " "))
            oSql.Append(String.Concat("where Id_version = ", Database("DBCentral").QueryLiteral.FromNumber(iIdVersion), " "))

            Return Database("DBCentral").NewCommand(oSql.ToString)
        Catch ex As Exception
            If dbCmdDeleteGenericoVersion IsNot Nothing Then
                dbCmdDeleteGenericoVersion.Dispose()
                dbCmdDeleteGenericoVersion = Nothing
            End If
            ' The version id and table name are passed to the logger as well, so the log entry
            ' shows which delete failed to build.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, iIdVersion, sNombreTabla)
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function
#End Region

#Region "UPDATE en acciones_estructura_documental de la versión a nulo"
    ''' <summary>
    ''' Desvincula una versión de las acciones de estructura documental
    ''' </summary>
    ''' <param name="iIdVersion">Identificador de la versión de documento</param>
    ''' <returns>Consulta preparada</returns>
    Friend Function dbCmdEliminaVersionDeAccionesEstructuraDocumental(ByVal iIdVersion As Integer, ByVal sAuditUpdate As String) As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try
            oSql = New StringBuilder(300)
            ' Clears the version reference on action rows instead of deleting them, so the actions
            ' themselves remain.
            oSql.Append("Update Tp_Acciones_Estructura_Documental set id_version=null ")
            ' Here the audit fragment arrives ready-made from the caller, rather than being built
            ' from Audit as in dbCmdUpdateDocumentoIdVersionProcedencia. An empty string leaves
            ' only the id_version assignment.
            oSql.Append(String.Concat(" ", sAuditUpdate))
            oSql.Append(String.Concat("where Id_version = ", Database("DBCentral").QueryLiteral.FromNumber(iIdVersion), " "))

            Return Database("DBCentral").NewCommand(oSql.ToString)
        Catch ex As Exception
            If dbCmdEliminaVersionDeAccionesEstructuraDocumental IsNot Nothing Then
                dbCmdEliminaVersionDeAccionesEstructuraDocumental.Dispose()
                dbCmdEliminaVersionDeAccionesEstructuraDocumental = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, iIdVersion, "Tp_Acciones_Estructura_Documental")
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function
#End Region

#Region "ELIMINAR de las tablas asociadas al DocumentoRama"
    ''' <summary>
    ''' Elimina los registros asociados a una rama de documento
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="iIdRama">Identificador de la rama</param>
    ''' <returns>Consulta preparada</returns>
    Friend Function dbCmdDeleteGenericoRama(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdRama As Integer, ByVal sNombreTabla As String) As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try
            oSql = New StringBuilder(300)
            ' The table name is validated the same way as in dbCmdDeleteGenericoVersion.
            oSql.Append(String.Concat("Delete From ", ValidarNombreTablaConsulta(sNombreTabla), " "))
            oSql.Append(String.Concat("where Id_rama = ", Database("DBCentral").QueryLiteral.FromNumber(iIdRama), " "))
            ' -1 means "any" for expediente and document. For example, (-1, -1, 12, T) deletes
            ' every row of T with Id_rama = 12, while (5, -1, 12, T) deletes only those of
            ' expediente 5. Any other value, including 0, adds the filter.
            If iIdExpediente <> -1 Then
                oSql.Append(String.Concat("and Id_expediente = ", Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente), " "))
            End If
            If iIdDocumento <> -1 Then
                oSql.Append(String.Concat("and Id_Documento = ", Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento), " "))
            End If

            Return Database("DBCentral").NewCommand(oSql.ToString)
        Catch ex As Exception
            If dbCmdDeleteGenericoRama IsNot Nothing Then
                dbCmdDeleteGenericoRama.Dispose()
                dbCmdDeleteGenericoRama = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, iIdExpediente, iIdDocumento, iIdRama, sNombreTabla)
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function
#End Region

#Region "INSERT en Tp_Acciones_Estructura_Documental"
    ''' <summary>
    ''' Crea el comando de inserción de registros en la tabla Tp_Acciones_Estructura_Documental
    ''' </summary>
    ''' <param name="iIdAccion">Identificador de la acción</param>
    ''' <param name="iIdEstructura">Identificador de la estructura documental</param>
    ''' <param name="iIdEstructuraAnterior">Identificador de la estructura documental anterior</param>
    ''' <param name="iIdTipoAccion">Identificador del tipo de acción</param>
    ''' <param name="oAuditValues">Valores de las columnas de auditoría</param>
    ''' <returns>Consulta preparada</returns>
    Friend Function dbCmdInsertarAccionesEstructuraDocumental(ByVal iIdAccion As Integer, ByVal iIdEstructura As Integer,
    ByVal iIdEstructuraAnterior As Integer, ByVal iIdTipoAccion As ComponentesDeServidor.Constantes.TiposAcciones, ByVal oAuditValues() As Object) As IDbCommand
        Dim oSql As System.Text.StringBuilder
        Dim sAuditInsertInto As String = ""
        Dim sAuditValues As String = ""

        Try
            oSql = New StringBuilder()

            ' Audit column names and audit values are fetched together and only when the database
            ' has those columns. This keeps the column list and the VALUES list the same length.
            If Audit.IsAuditColumnsPresent = True Then
                sAuditInsertInto = Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' Audit column names follow Id_Tipo_accion inside the parentheses. Their values follow
            ' the fourth value below, in whatever order the Audit helper defines.
            oSql.Append(String.Concat("INSERT INTO TP_Acciones_Estructura_Documental (Id_Accion, Id_Estructura, Id_Estructura_Anterior, Id_Tipo_accion ", sAuditInsertInto))
            oSql.Append(String.Concat(") VALUES ( ", Database("DBCentral").QueryLiteral.FromNumber(iIdAccion), " "))
            oSql.Append(String.Concat(", ", Database("DBCentral").QueryLiteral.FromNumber(iIdEstructura), " "))
            oSql.Append(String.Concat(", ", Database("DBCentral").QueryLiteral.FromNumber(iIdEstructuraAnterior), " "))
            ' The TiposAcciones enum value is passed to FromNumber as its underlying number.
            oSql.Append(String.Concat(", ", Database("DBCentral").QueryLiteral.FromNumber(iIdTipoAccion), " "))
            oSql.Append(String.Concat(" ", sAuditValues))
            oSql.Append(") ")

            Return Database("DBCentral").NewCommand(oSql.ToString)
        Catch ex As Exception
            If dbCmdInsertarAccionesEstructuraDocumental IsNot Nothing Then
                dbCmdInsertarAccionesEstructuraDocumental.Dispose()
                dbCmdInsertarAccionesEstructuraDocumental = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSql = Nothing
        End Try
    End Function
#End Region

#Region "VALIDACIÓN DE VALORES INSERTADOS EN CONSULTAS"
    ''' <summary>
    ''' Comprueba que una lista de identificadores sólo contiene números, comas, paréntesis, signos y espacios
    ''' </summary>
    ''' <param name="sIds">Lista de identificadores</param>
    ''' <returns>La misma lista, si es válida</returns>
    Private Function ValidarListaIdsConsulta(ByVal sIds As String) As String
        ' A null list is returned unchanged without any check. The callers then call ToString on
        ' it, which throws NullReferenceException inside their own Try.
        If sIds IsNot Nothing Then
            For Each c As Char In sIds
                ' Allowed characters are digits, comma, parentheses, minus sign and whitespace.
                ' For example, "(3, 17,-2)" passes, while "3;4" throws on the semicolon. Only
                ' single characters are checked, not the shape of the list.
                If Not ((c >= "0"c AndAlso c <= "9"c) OrElse c = ","c OrElse c = "("c OrElse c = ")"c OrElse c = "-"c OrElse Char.IsWhiteSpace(c)) Then
                    ' This ArgumentException is raised inside the calling builder's Try, so it is
                    ' logged there and surfaces to the caller as LogSavedException.
                    Throw New ArgumentException("Lista de identificadores no válida", "sIds")
                End If
            Next
        End If
        Return sIds
    End Function

    ''' <summary>
    ''' Comprueba que un nombre de tabla sólo contiene letras, números, guiones bajos, puntos y corchetes
    ''' </summary>
    ''' <param name="sNombre">Nombre de la tabla</param>
    ''' <returns>El mismo nombre, si es válido</returns>
    Private Function ValidarNombreTablaConsulta(ByVal sNombre As String) As String
        ' Null is returned unchanged, and String.Concat in the calling builder treats it as an
        ' empty string.
        If sNombre IsNot Nothing Then
            For Each c As Char In sNombre
                ' Char.IsLetterOrDigit accepts any Unicode letter or digit, not only ASCII. For
                ' example, "dbo.[TP_Ramas_Documentos]" passes, while a space, hyphen or semicolon
                ' throws.
                If Not (Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "."c OrElse c = "["c OrElse c = "]"c) Then
                    Throw New ArgumentException("Nombre de tabla no válido", "sNombre")
                End If
            Next
        End If
        Return sNombre
    End Function
#End Region

End Module
