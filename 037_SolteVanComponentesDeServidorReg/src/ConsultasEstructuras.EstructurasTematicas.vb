' Builds, without running them, the IDbCommand objects that read or delete the document structures
' of thematic versions (ramas, versiones, fases, files and signatures) in the DBCentral database.
' Each function assembles SQL text in a StringBuilder, turns most ids into literals through
' QueryLiteral, and hands the text to NewCommand; the caller then executes the command and owns
' it. The delete entry point checks the provider and routes to a SQL Server or an OleDb variant,
' because the two dialects write a delete over a join differently. Several builders take a raw
' sFiltro condition that is appended after AND, and every function uses the same log-and-rethrow
' error handling.
Imports Generic.Databases
Imports System.Text
Imports Generic.Log.Server
Imports System.Data
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Module ConsultasEstructuras


    ''' <summary>
    ''' Entry point for deleting a version's structure links. Only the SqlServer provider takes the
    ''' first branch; every other provider gets the OleDb form. Resolving Database("DBCentral")
    ''' happens inside the Try, so a failure there is also logged and rethrown.
    ''' </summary>
    Friend Function dbCmdDeleteTpVersionEstructuras(ByVal iIdVersion As Integer _
                                             ) As IDbCommand

        Try
            If Database("DBCentral").CurrentDBProvider = Generic.Databases.Database.SupportedDBProviders.SqlServer Then
                Return dbCmdDeleteTpVersionEstructurasSqlServer(iIdVersion)
            Else
                Return dbCmdDeleteTpVersionEstructurasOleDb(iIdVersion)
            End If


        Catch ex As Exception

            ' The variants already log and throw LogSavedException, which this Catch also traps,
            ' so a failure inside them is written to the log twice before a fresh
            ' LogSavedException reaches the caller, without the original as its cause.
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
        End Try

    End Function
    ''' <summary>
    ''' SQL Server form of the delete over a join: "DELETE table FROM (join)" removes the rows of
    ''' Tp_Versiones_Estructura_Documental for the version whose id_estructura has a matching
    ''' estructura_documental row. Because of the INNER JOIN, link rows with no matching structure
    ''' are left in place.
    ''' </summary>
    Friend Function dbCmdDeleteTpVersionEstructurasSqlServer(ByVal iIdVersion As Integer) _
                                             As IDbCommand


        Dim sSql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try

            sSql = New StringBuilder()
            sSql.Append(" delete Tp_Versiones_Estructura_Documental ")
            sSql.Append("  FROM ( estructura_documental INNER JOIN Tp_Versiones_Estructura_Documental ON estructura_documental.id_estructura = Tp_Versiones_Estructura_Documental.id_estructura ) ")
            sSql.Append(" WHERE Id_version = " & Database("DBCentral").QueryLiteral.FromNumber(iIdVersion))


            dbCmd = Database("DBCentral").NewCommand(sSql.ToString())

        Catch ex As Exception
            ' A command that was partly built is disposed before the rethrow. A failing call
            ' therefore always ends in an exception and never hands the caller a command.
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            ' This only drops the builder reference; the command already holds its own copy of the
            ' SQL text, so clearing it here cannot affect the returned value.
            sSql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Same delete as the SQL Server variant, written in the Access/Jet style that names the target
    ''' as "table.*" before FROM.
    ''' </summary>
    Friend Function dbCmdDeleteTpVersionEstructurasOleDb(ByVal iIdVersion As Integer) _
                                             As IDbCommand


        Dim sSql As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try

            sSql = New StringBuilder()
            sSql.Append(" delete Tp_Versiones_Estructura_Documental.* ")
            sSql.Append("  FROM ( estructura_documental INNER JOIN Tp_Versiones_Estructura_Documental ON estructura_documental.id_estructura = Tp_Versiones_Estructura_Documental.id_estructura ) ")
            sSql.Append(" WHERE Id_version = " & Database("DBCentral").QueryLiteral.FromNumber(iIdVersion))


            dbCmd = Database("DBCentral").NewCommand(sSql.ToString())

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Returns every column of estructura_documental for one document of one expediente. An empty
    ''' sFiltro leaves only those two conditions.
    ''' </summary>
    Friend Function dbCmdSelectEstructurasDeDocumentoSegunFiltro(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sFiltro As String) As IDbCommand

        Dim sSql As StringBuilder
        Dim dbCmd As IDbCommand
        Try

            '' Select de todos lo elementos de una estructura documental
            sSql = New StringBuilder(313)

            sSql.Append("SELECT  * ")
            sSql.Append("FROM estructura_documental  ")
            sSql.Append("WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " AND ")
            sSql.Append(" id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' sFiltro is appended verbatim, so it must be a complete SQL condition that uses this
            ' query's column names. For example, "fecha_final is null" gives "... id_documento =
            ' <id> AND fecha_final is null".
            If sFiltro <> "" Then sSql.Append(" AND " & sFiltro)


            dbCmd = Database("DBCentral").NewCommand(sSql.ToString())

        Catch ex As Exception

            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' One row per combination of the document's structure, linked file, signature instance and
    ''' group-documentation function. Because every join is a LEFT JOIN, a structure with no files
    ''' or no type data still appears, with NULLs in those columns.
    ''' </summary>
    Friend Function dbCmdSelectInfoFirmaDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sSql As StringBuilder
        Dim dbCmdSelect As IDbCommand = Nothing

        Try
            '' Información de una estructura en un documento para cargarla en la propiedad InfoFirma.
            sSql = New StringBuilder()
            sSql.Append("SELECT Estructura_Documental.Id_Expediente, Estructura_Documental.Id_Documento, Estructura_Documental.Id_Estructura, Estructura_Documental.Id_Estructura_Padre, ")
            sSql.Append("Estructura_Documental.Id_Documentacion, Estructura_Documental.Id_Tipo_Estructura, Estructura_Documental.Titulo, Estructura_Documental.Fecha_Final, ")
            sSql.Append("Estructura_Documental.Id_Grupo_documental, Archivos.Id_Archivo, Archivos.Ruta, Archivos.Id_Elemento_Firmado, instancias_Nuevas_firmas.Id_Entidad, ")
            sSql.Append("instancias_Nuevas_firmas.Id_Entidad_Certificadora, instancias_Nuevas_firmas.Numero_Serie,instancias_Nuevas_firmas.nif_en_archivo,instancias_Nuevas_firmas.Fecha_Firma, TIPOS_Grupos_Documentales_Documentacion.Opcional, instancias_Nuevas_firmas.Fecha_Fin_Validez_Certificado, ")
            sSql.Append("TIPOS_Grupos_Documentales_Documentacion.Firma_Parametrizada, ")
            sSql.Append("TIPOS_Grupos_Documentales_Documentacion.Firma_Homogenea, TIPOS_Grupos_Documentales_Documentacion.Permitir_Archivos_No_Firmados, ")
            sSql.Append("TIPOS_Grupos_Documentales_Documentacion_Funciones.Id_Funcion, TIPOS_Grupos_Documentales_Documentacion_Funciones.Firma, TIPOS_Grupos_Documentales_Documentacion_Funciones.aplicacion_modificados, TIPOS_Grupos_Documentales_Documentacion.Requiere_Firma_Tortafen ")
            sSql.Append("FROM ((Estructura_Documental LEFT JOIN TIPOS_Grupos_Documentales_Documentacion ON (Estructura_Documental.Id_Grupo_documental = ")
            sSql.Append("TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental) AND (Estructura_Documental.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion)) ")
            sSql.Append("LEFT JOIN (Estructura_Documental_Archivos LEFT JOIN (Archivos LEFT JOIN instancias_Nuevas_firmas ON Archivos.Id_Elemento_Firmado = instancias_Nuevas_firmas.Id_Elemento_Firmado) ON ")
            sSql.Append("Estructura_Documental_Archivos.Id_Archivo = Archivos.Id_Archivo) ON Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura) LEFT JOIN ")
            sSql.Append("TIPOS_Grupos_Documentales_Documentacion_Funciones ON (TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion_Funciones.Id_Documentacion) ")
            sSql.Append("AND (TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental = TIPOS_Grupos_Documentales_Documentacion_Funciones.Id_Grupo_Documental) ")
            sSql.Append("WHERE ( ((Estructura_Documental.Id_Expediente)=" & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSql.Append(") AND ((Estructura_Documental.Id_Documento)=" & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' The Fecha_Final tests on the left-joined tables keep rows that have no match there
            ' (all NULL) but drop matches whose Fecha_Final is set. A file whose only signature
            ' instances are all closed therefore disappears from the result instead of showing
            ' NULL signature columns. The same applies to a structure whose function rows are all
            ' closed.
            sSql.Append(") AND ((Estructura_Documental.Fecha_Final) Is Null) AND ((TIPOS_Grupos_Documentales_Documentacion_Funciones.Fecha_Final) Is Null) AND (Instancias_Nuevas_Firmas.Fecha_Final IS NULL))")

            dbCmdSelect = Database("DBCentral").NewCommand(sSql.ToString())

        Catch ex As Exception

            If Not dbCmdSelect Is Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return dbCmdSelect

    End Function
    Friend Function dbCmdSelectTpEstructuraDocumentalTematica(ByVal iIdExpediente As Integer, ByVal iIdioma As Integer)
        Dim sSql As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sSql = New StringBuilder()

            ' DISTINCT collapses the repeats produced when a rama holds several documents of the
            ' same section. The result is one row per rama, section and agrupación, with names in
            ' the requested language.
            sSql.Append(" SELECT distinct Tp_Trabajos_Profesionales.Codigo_Trabajo_Profesional, Tp_Ramas.Id_Rama, Documentos.Id_Expediente, " &
                " Tp_Ramas.Id_Tipo_Rama as Id_Tipo_Rama, Tipos_tp_Secciones_Documentos.Id_Tipo_Seccion as Id_Tipo_Seccion, " &
                "tipos_tp_agrupaciones_secciones.Id_Tipo_Agrupacion as Id_Tipo_Agrupacion, " &
                "  tipos_tp_secciones_idiomas.Nombre as Nombre_Seccion, tipos_tp_agrupaciones_idiomas.Nombre as Nombre_Agrupacion, tipos_tp_ramas_idiomas.Nombre  as Nombre_Rama ")
            ' Correlated subquery: for each rama, the highest id_version among its versions with
            ' sin_efecto = 0 and no fecha_final. It yields NULL when the rama has no such version.
            sSql.Append(" , (select max(id_version) from tp_versiones where id_rama=tp_ramas_documentos.id_rama and sin_efecto=0 and fecha_final is null) as Id_Version  ")
            sSql.Append(" FROM ((((((Tp_Ramas INNER JOIN Tp_Ramas_Documentos ON Tp_Ramas.Id_Rama = Tp_Ramas_Documentos.Id_Rama) ")
            sSql.Append(" INNER JOIN Tp_Trabajos_Profesionales ON Tp_Ramas.Id_Trabajo_Profesional = Tp_Trabajos_Profesionales.Id_Trabajo_Profesional) ")
            sSql.Append(" INNER JOIN Documentos ON (Tp_Ramas_Documentos.Id_Documento = Documentos.Id_Documento) AND (Tp_Ramas_Documentos.Id_Expediente = Documentos.Id_Expediente)) ")
            sSql.Append(" INNER JOIN ((tipos_tp_secciones INNER JOIN Tipos_tp_Secciones_Documentos ON tipos_tp_secciones.Id_Tipo_Seccion = Tipos_tp_Secciones_Documentos.Id_Tipo_Seccion) ")
            sSql.Append(" INNER JOIN tipos_tp_secciones_idiomas ON tipos_tp_secciones.Id_Tipo_Seccion = tipos_tp_secciones_idiomas.Id_Tipo_Seccion) ")
            sSql.Append(" ON Documentos.Id_Tipo_Documento_Titulo = Tipos_tp_Secciones_Documentos.Id_Tipo_Documento_Titulo) ")
            sSql.Append(" INNER JOIN ((tipos_tp_agrupaciones INNER JOIN tipos_tp_agrupaciones_idiomas ON tipos_tp_agrupaciones.Id_Tipo_Agrupacion = tipos_tp_agrupaciones_idiomas.Id_Tipo_Agrupacion) ")
            sSql.Append(" " &
                " INNER JOIN tipos_tp_agrupaciones_secciones ON tipos_tp_agrupaciones.Id_Tipo_Agrupacion = tipos_tp_agrupaciones_secciones.Id_Tipo_Agrupacion) ")
            sSql.Append(" ON Tipos_tp_Secciones_Documentos.Id_Tipo_Seccion = tipos_tp_agrupaciones_secciones.Id_Tipo_Seccion) ")
            sSql.Append(" INNER JOIN tipos_tp_ramas_agrupaciones ON (Tp_Ramas.Id_Tipo_Rama = tipos_tp_ramas_agrupaciones.Id_Tipo_Rama) ")
            sSql.Append(" AND (tipos_tp_agrupaciones_secciones.Id_Tipo_Agrupacion = tipos_tp_ramas_agrupaciones.Id_Tipo_Agrupacion)) ")
            sSql.Append(" INNER JOIN (tipos_tp_ramas INNER JOIN tipos_tp_ramas_idiomas ON tipos_tp_ramas.Id_Tipo_Rama = tipos_tp_ramas_idiomas.Id_Tipo_Rama) ")
            sSql.Append(" ON tipos_tp_ramas_agrupaciones.Id_Tipo_Rama = tipos_tp_ramas.Id_Tipo_Rama ")
            sSql.Append(" WHERE documentos.Id_Expediente=" & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' iIdioma is appended with ToString rather than through QueryLiteral; as an Integer it
            ' only renders as digits with an optional minus sign. The same language is required
            ' for rama, section and agrupación names, so a rama lacking any one of the three names
            ' in that language drops out.
            sSql.Append(" And  tipos_tp_ramas_idiomas.id_idioma=" & iIdioma.ToString())
            sSql.Append(" And  tipos_tp_secciones_idiomas.id_idioma=" & iIdioma.ToString())
            sSql.Append(" And  tipos_tp_agrupaciones_idiomas.id_idioma=" & iIdioma.ToString())
            ' Only open rama-document links and open ramas are listed; a rama or link that has
            ' been closed with a Fecha_Final no longer appears.
            sSql.Append("  AND (TP_Ramas_Documentos.Fecha_Final IS NULL) AND (TP_Ramas.Fecha_Final IS NULL) ")
            dbCmd = Database("DBCentral").NewCommand(sSql.ToString())

        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' One row per open rama of the expediente and each of its open document links, so a rama
    ''' spread over three documents yields three rows. The rama's full column set is repeated in
    ''' each row.
    ''' </summary>
    Friend Function dbCmdSelectTpEstructuraDocumentalTematicaRamasDeExpediente(ByVal iIdExpediente As Integer) As IDbCommand
        Dim sSql As StringBuilder
        Dim dbCmd As IDbCommand


        Try
            sSql = New StringBuilder()

            sSql.Append(" SELECT Tp_Ramas_Documentos.Id_Expediente,Tp_Ramas_Documentos.Id_Documento, Tp_ramas.* ")
            sSql.Append(" FROM Tp_Ramas INNER JOIN Tp_Ramas_Documentos ON Tp_Ramas.Id_Rama = Tp_Ramas_Documentos.Id_Rama ")
            sSql.Append(" WHERE Tp_Ramas.Id_expediente=" & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSql.Append(" AND Tp_Ramas.Fecha_final is null ")
            sSql.Append(" AND Tp_Ramas_Documentos.Fecha_final is null ")

            dbCmd = Database("DBCentral").NewCommand(sSql.ToString())

        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function
    Friend Function dbCmdSelectTpEstructuraDocumentalTematicaUltimaVersionDeRama(ByVal iIdVersion As Integer, ByVal sFiltro As String) As IDbCommand
        Dim sSql As StringBuilder
        Dim dbCmd As IDbCommand


        Try
            sSql = New StringBuilder()

            ' Each structure linked to the version comes back with its Estructura_Documental
            ' columns plus the rama and version data. DISTINCT removes the repeats that the join
            ' to group documentation can add.
            sSql.Append(" SELECT distinct Estructura_Documental.*,    Id_Documentacion_Padre,Tp_Ramas.id_tipo_rama,Tp_Ramas.Id_Trabajo_Profesional, Tp_Ramas.Numero_Rama,Tp_Versiones.Id_Version, Tp_Versiones.Id_Rama, Tp_Versiones.Version, Tp_Versiones.Numero_Version ")

            sSql.Append("  FROM (((Tp_Ramas INNER JOIN Tp_Versiones ON Tp_Ramas.Id_Rama = Tp_Versiones.Id_Rama)  ")
            sSql.Append(" INNER JOIN Tp_Versiones_Estructura_Documental ON Tp_Versiones.Id_Version = Tp_Versiones_Estructura_Documental.Id_Version)   ")
            sSql.Append(" INNER JOIN Estructura_Documental ON Tp_Versiones_Estructura_Documental.Id_Estructura = Estructura_Documental.Id_Estructura)   ")
            ' LEFT JOIN on both group and documentation ids keeps structures that have no matching
            ' group-documentation type; the columns taken from that table are then NULL.
            sSql.Append(" LEFT JOIN TIPOS_Grupos_Documentales_Documentacion ON (Estructura_Documental.Id_Grupo_documental = TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental)   ")
            sSql.Append(" AND (Estructura_Documental.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion) ")

            sSql.Append(" WHERE Tp_Versiones.Id_version=" & Database("DBCentral").QueryLiteral.FromNumber(iIdVersion))
            ' As in the other builders, sFiltro must be a full condition; it is joined with "And"
            ' and skipped when empty.
            If sFiltro <> "" Then sSql.Append(" And " & sFiltro & "")


            dbCmd = Database("DBCentral").NewCommand(sSql.ToString())

        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Lists the files attached to the structures of one version. The chain is all INNER JOINs, so
    ''' structures without files, and files without a structure link, are not returned.
    ''' </summary>
    Friend Function dbCmdSelectArchivosDeEstructurasTematicas(ByVal iIdVersion As Integer, ByVal sFiltro As String) As IDbCommand

        Dim sSql As StringBuilder
        Dim dbCmd As IDbCommand
        Try

            '' Select de todos lo elementos de una estructura documental
            sSql = New StringBuilder(313)

            sSql.Append("SELECT archivos.id_archivo , Estructura_Documental_Archivos.id_estructura , Estructura_Documental_Archivos.fecha_final, archivos.ruta, archivos.id_estado_informatico, ")
            sSql.Append("archivos.id_tipo_archivo, archivos.id_estatus_verificado, Estructura_Documental_Archivos.fecha_inicial, ")
            sSql.Append("archivos.id_entrada_archivo, archivos.id_formato, archivos.usuario_validacion, archivos.fecha_validacion, archivos.id_elemento_firmado, Estructura_Documental.id_documento, id_Estructura_padre ")
            ' The extra trace columns are added only when the ActivarTraza setting equals 1, so
            ' the column set of the result depends on configuration. Code reading these columns by
            ' name must cope with their absence. A setting that CDbl cannot convert makes the
            ' conversion throw, which ends in the usual log-and-rethrow.
            If CDbl(ConfigurationSettings.AppSettings.Get("ActivarTraza")) = 1 Then
                sSql.Append(",Estructura_Documental.orden, Estructura_Documental.importada_version_procedencia,Tp_Ramas.Id_Trabajo_Profesional, Tp_Ramas.Numero_Rama, Tp_Versiones.Id_Version, Tp_Versiones.Id_Rama, Tp_Versiones.Version, Tp_Versiones.Numero_Version ")
            End If
            ' Estructura_Documental_Archivos.fecha_final is selected but not filtered, so closed
            ' file links are returned too unless sFiltro excludes them.
            sSql.Append(" FROM Archivos INNER JOIN ((((Tp_Ramas INNER JOIN Tp_Versiones ON Tp_Ramas.Id_Rama = Tp_Versiones.Id_Rama) ")
            sSql.Append(" INNER JOIN Tp_Versiones_Estructura_Documental ON Tp_Versiones.Id_Version = Tp_Versiones_Estructura_Documental.Id_Version) ")
            sSql.Append(" INNER JOIN Estructura_Documental ON Tp_Versiones_Estructura_Documental.Id_Estructura = Estructura_Documental.Id_Estructura) ")
            sSql.Append(" INNER JOIN Estructura_Documental_Archivos ON Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura) ")
            sSql.Append(" ON Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo ")
            sSql.Append(" WHERE Tp_Versiones.id_version = " & Database("DBCentral").QueryLiteral.FromNumber(iIdVersion))
            If sFiltro <> "" Then sSql.Append(" And " & sFiltro)

            dbCmd = Database("DBCentral").NewCommand(sSql.ToString())

        Catch ex As Exception

            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Lists the phases hanging from the version's structures, joined through Id_Estructura_Padre.
    ''' The join to Tp_Fases supplies columns such as descripcion and also drops phase links whose
    ''' phase does not exist.
    ''' </summary>
    Friend Function dbCmdSelectTpFasesDeEstructurasTematicas(ByVal iIdVersion As Integer, ByVal bSoloActivas As Boolean, ByVal sFiltro As String) As IDbCommand

        Dim sSql As StringBuilder
        Dim dbCmd As IDbCommand
        Try

            '' Select de todos lo elementos de una estructura documental
            sSql = New StringBuilder(313)

            sSql.Append("SELECT distinct Tp_Fases_Estructura_Documental.id_fase , Tp_Fases_Estructura_Documental.id_estructura_padre , id_ordinal, descripcion, Tp_Fases_Estructura_Documental.fecha_inicial,Tp_Fases_Estructura_Documental.fecha_final,id_documento, Tp_Ramas.Id_Trabajo_Profesional, Tp_Ramas.Numero_Rama, Tp_Versiones.Id_Version, Tp_Versiones.Id_Rama, Tp_Versiones.Version, Tp_Versiones.Numero_Version ")
            sSql.Append(" FROM ((((Tp_Ramas INNER JOIN Tp_Versiones ON Tp_Ramas.Id_Rama = Tp_Versiones.Id_Rama) ")
            sSql.Append(" INNER JOIN Tp_Versiones_Estructura_Documental ON Tp_Versiones.Id_Version = Tp_Versiones_Estructura_Documental.Id_Version) ")
            sSql.Append(" INNER JOIN Estructura_Documental ON Tp_Versiones_Estructura_Documental.Id_Estructura = Estructura_Documental.Id_Estructura) ")
            sSql.Append(" INNER JOIN Tp_Fases_Estructura_Documental ON Estructura_Documental.Id_Estructura = Tp_Fases_Estructura_Documental.Id_Estructura_Padre) ")
            sSql.Append(" INNER JOIN Tp_Fases ON Tp_Fases_Estructura_Documental.Id_Fase = Tp_Fases.Id_Fase ")
            sSql.Append(" WHERE Tp_Versiones.id_version = " & Database("DBCentral").QueryLiteral.FromNumber(iIdVersion) & "")
            ' With bSoloActivas False, closed phase links (Fecha_final set) are returned alongside
            ' open ones.
            If bSoloActivas Then sSql.Append(" And Tp_Fases_Estructura_Documental.Fecha_final is null ")
            If sFiltro <> "" Then sSql.Append(" And " & sFiltro & "")

            dbCmd = Database("DBCentral").NewCommand(sSql.ToString())

        Catch ex As Exception

            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Signature certificates of the version's files, read from Instancias_Firmas. Unlike the
    ''' new-signature query below, no Fecha_Final filter is applied and there is no DISTINCT, so a
    ''' certificate can repeat once per file and structure path.
    ''' </summary>
    Friend Function dbCmdSelectCertificadosDeFirmaActualesEstructuraTematica(ByVal iIdVersion As Integer) As IDbCommand
        Dim sSql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sSql = New StringBuilder(382)

            ' The name is built with + concatenation. Every row carries the same fixed NombreCA
            ' text and a CA value of 1 rather than values read from a table.
            sSql.Append(" SELECT (Nombre+ ' ' + Apellido1+ ' ' +Apellido2) as Nombre,Nif,'ENTIDAD EMISORA DE PRUEBA' AS NombreCA,numero_serie,1 as CA,Instancias_Firmas.Id_Elemento_Firmado as IdElementoFirmado, Instancias_Firmas.Id_Certificado, certificados.id_entidad as IdEntidad, Tp_Ramas.Id_Trabajo_Profesional, Tp_Ramas.Numero_Rama, Tp_Versiones.Id_Version, Tp_Versiones.Id_Rama, Tp_Versiones.Version, Tp_Versiones.Numero_Version ")
            ' Nested join syntax: each "X INNER JOIN Y ... ON" pair closes from the inside out.
            ' The ON after Estructura_Documental_Archivos binds Archivos, and the next ON binds
            ' Elementos_Firmados, so reordering these pieces changes which tables each condition
            ' joins.
            sSql.Append(" FROM         Elementos_Firmados INNER JOIN")
            sSql.Append(" Archivos INNER JOIN")
            sSql.Append(" TP_Ramas INNER JOIN")
            sSql.Append(" TP_Versiones ON TP_Ramas.Id_Rama = TP_Versiones.Id_Rama INNER JOIN")
            sSql.Append(" TP_Versiones_Estructura_Documental ON TP_Versiones.Id_Version = TP_Versiones_Estructura_Documental.Id_Version INNER JOIN")
            sSql.Append(" Estructura_Documental ON TP_Versiones_Estructura_Documental.Id_Estructura = Estructura_Documental.Id_Estructura INNER JOIN")
            sSql.Append(" Estructura_Documental_Archivos ON Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura ON ")
            sSql.Append(" Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo ON ")
            sSql.Append(" Elementos_Firmados.Id_Elemento_Firmado = Archivos.Id_Elemento_Firmado INNER JOIN")
            sSql.Append(" Instancias_Firmas ON Elementos_Firmados.Id_Elemento_Firmado = Instancias_Firmas.Id_Elemento_Firmado INNER JOIN")
            sSql.Append(" Certificados ON Instancias_Firmas.Id_Certificado = Certificados.Id_Certificado INNER JOIN")
            ' The INNER JOINs to the entity and person tables drop any signature whose certificate
            ' entity has no person record.
            sSql.Append(" DATOS_ENTIDADES_Entidades ON Certificados.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad INNER JOIN")
            sSql.Append(" DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")

            sSql.Append(" WHERE ( tp_versiones.id_version = ")
            sSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdVersion))
            sSql.Append(" ) ")

            dbCmd = Database("DBCentral").NewCommand(sSql.ToString())

        Catch ex As Exception

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' New-signature variant for a version: data comes from instancias_Nuevas_firmas. DISTINCT
    ''' collapses the repeats that arise when a signed element is reached through several
    ''' structures.
    ''' </summary>
    Friend Function dbCmdSelectCertificadosDeFirmaNuevosEstructuraTematica(ByVal iIdVersion As Integer) As IDbCommand
        Dim sSql As StringBuilder
        Dim dbCmdSelect As IDbCommand = Nothing

        Try

            sSql = New StringBuilder(882)

            ' Select que devuelve los certificados de una versión temática.

            sSql.Append("SELECT DISTINCT instancias_Nuevas_firmas.id_elemento_firmado as IdElementoFirmado, instancias_Nuevas_firmas.id_entidad as IdEntidad, " &
                "instancias_Nuevas_firmas.Id_Entidad_Certificadora as CA, instancias_Nuevas_firmas.Numero_Serie as NumeroSerie,Tp_Ramas.Id_Trabajo_Profesional, Tp_Ramas.Numero_Rama, Tp_Versiones.Id_Version, Tp_Versiones.Id_Rama, Tp_Versiones.Version, Tp_Versiones.Numero_Version,Nombre_En_Archivo as NombreEnArchivo,  Nif_En_Archivo as NifEnArchivo,  NombreCa_En_Archivo as NombreCaEnArchivo ")
            sSql.Append(" FROM (Elementos_Firmados INNER JOIN (Archivos INNER JOIN ((((Tp_Ramas INNER JOIN Tp_Versiones ON Tp_Ramas.Id_Rama = Tp_Versiones.Id_Rama) ")
            sSql.Append(" INNER JOIN Tp_Versiones_Estructura_Documental ON Tp_Versiones.Id_Version = Tp_Versiones_Estructura_Documental.Id_Version) ")
            sSql.Append(" INNER JOIN Estructura_Documental ON Tp_Versiones_Estructura_Documental.Id_Estructura = Estructura_Documental.Id_Estructura) ")
            sSql.Append(" INNER JOIN Estructura_Documental_Archivos ON Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura) ")
            sSql.Append(" ON Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo) ON Elementos_Firmados.Id_Elemento_Firmado = Archivos.Id_Elemento_Firmado) ")
            sSql.Append(" INNER JOIN instancias_Nuevas_firmas ON Elementos_Firmados.Id_Elemento_Firmado = instancias_Nuevas_firmas.Id_Elemento_Firmado ")
            sSql.Append(" WHERE ( tp_versiones.id_version = ")
            sSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdVersion))
            ' Only signature instances that are still open (no Fecha_Final) are returned, so a
            ' version whose signatures were all closed yields no rows.
            sSql.Append(" ) AND (Instancias_Nuevas_Firmas.Fecha_Final IS NULL) ")

            dbCmdSelect = Database("DBCentral").NewCommand(sSql.ToString())

        Catch ex As Exception

            If Not dbCmdSelect Is Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sSql = Nothing
        End Try

        Return dbCmdSelect
    End Function
End Module
