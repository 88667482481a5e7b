' Builds, without running, the IDbCommand objects for the DBCentral database that read document
' signatures and signer certificates, related documents, work type, file typology, building phase
' groups, document types and the documentation groups a document type requires. Each function
' builds its SQL text in a StringBuilder, formats numbers, strings and dates as literals through
' Database("DBCentral").QueryLiteral, and returns the result of NewCommand to the caller, which
' runs and disposes it. The parameters fit together: certificate ids from the totals query can be
' joined into the list that dbCmdSelectDatosFirmantes takes, and typology, work type, relation and
' phase group code are the inputs of dbCmdSelectTipoDocumento, whose id_tipo_documento is the
' input of dbCmdSelectGruposDocumentales. Any failure is written to the log and raised again as
' LogSavedException.
Option Strict On
Option Explicit On

Imports System.Text
Imports Generic.Databases
Imports Generic.Log.Server.LogServer

Partial Friend Module ConsultasEstructuras

#Region "Consultas de la construcción de los objetos IDbCommand que cogen la informacion relativa a la firma de los documentos/ficheros "

    ''' <summary>
    ''' Returns the signature instances still open (Fecha_Final IS NULL) on the files of one
    ''' document, one row per distinct signer, certificate and file combination, with the signer
    ''' name, NIF, certifying authority, serial number, signing date and the certificate data stored
    ''' with the file.
    ''' </summary>
    Friend Function dbCmdSelectCertificadosDeFirmaNuevos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim stSQL As StringBuilder

        Try

            stSQL = New StringBuilder

            'Recuperamos los Certificados que no han pasado por el WF
            stSQL.Append(" SELECT DISTINCT     DATOS_ENTIDADES_Personas.Nombre + ' ' + DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 AS Nombre, ")
            stSQL.Append(" DATOS_ENTIDADES_Entidades.NIF,instancias_Nuevas_firmas.id_elemento_firmado as  IdElementoFirmado, instancias_Nuevas_firmas.id_entidad as IdEntidad, instancias_Nuevas_firmas.Id_Entidad_Certificadora as IdEntidadCertificadora, instancias_Nuevas_firmas.Numero_Serie as NumeroSerie, instancias_Nuevas_firmas.Fecha_Firma as FechaFirma, ")
            stSQL.Append(" TIPOS_Entidades_Certificadoras.Id_Entidad_Certificadora as Ca, TIPOS_Entidades_Certificadoras.Descripcion AS NombreCa, Firma_Certificacion, ")
            stSQL.Append(" Estructura_Documental.Id_Estructura, Archivos.Id_Archivo, Nombre_En_Archivo as NombreEnArchivo,  Nif_En_Archivo as NifEnArchivo,  NombreCa_En_Archivo as NombreCaEnArchivo, fecha_inicio_validez_certificado as fechainiciovalidezcertificado, fecha_fin_validez_certificado as  fechafinvalidezcertificado ")
            ' The nested parentheses group the joins two at a time. Access/Jet needs that form
            ' when a query has more than one join, and SQL Server also accepts it, so one text can
            ' serve both providers.
            stSQL.Append(" FROM Estructura_Documental INNER JOIN ((((((Elementos_Firmados INNER JOIN instancias_Nuevas_firmas ON Elementos_Firmados.Id_Elemento_Firmado = instancias_Nuevas_firmas.Id_Elemento_Firmado) ")
            stSQL.Append(" INNER JOIN TIPOS_Entidades_Certificadoras ON instancias_Nuevas_firmas.Id_Entidad_Certificadora = TIPOS_Entidades_Certificadoras.Id_Entidad_Certificadora) ")
            ' The entity and person tables are LEFT joins, so a signature whose entity or person
            ' row is missing still appears, with those columns empty, and is not dropped from the
            ' result.
            stSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Entidades ON instancias_Nuevas_firmas.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad) ")
            stSQL.Append(" INNER JOIN Archivos ON Elementos_Firmados.Id_Elemento_Firmado = Archivos.Id_Elemento_Firmado)  ")
            stSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad) ")
            stSQL.Append(" INNER JOIN Estructura_Documental_Archivos ON Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo) ON Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura ")
            ' The expediente and document ids decide which Estructura_Documental rows, and so
            ' which of their files, are read.
            stSQL.Append(  _
                        "WHERE ( estructura_documental.id_expediente = " & _
                        Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & _
                        " ) ")

            ' Closed instances, those with a Fecha_Final, are left out, so each file shows only
            ' its current signatures.
            stSQL.Append("AND ( estructura_documental.id_documento = " & _
                        Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & _
                        " ) AND (Instancias_Nuevas_Firmas.Fecha_Final IS NULL) ")

            dbCmd = Database("DBCentral").NewCommand(stSQL.ToString())
        Catch ex As Exception
            ' A null check guards the disposal, because the exception may happen before NewCommand
            ' has returned a command.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' The original exception is written to the log, and callers then get only a
            ' LogSavedException, which they can treat as an error that was already logged.
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Only the local reference is cleared. The returned command is not touched and now
            ' belongs to the caller.
            stSQL = Nothing

        End Try

        Return dbCmd
    End Function


    ''' <summary>
    ''' Obtiene todos los certificados de firma para un expediente/documento que sean vigentes en la fecha dtFecha
    ''' </summary>
    ''' <param name="iIdExpediente">Id_Expediente del expediente/documento</param>
    ''' <param name="iIdDocumento">Id_Documento del expediente/documento</param>
    ''' <param name="dtFecha">Fecha de la firma del elemento firmado</param>
    ''' <returns>Un IDbCommand con la consulta preparada</returns>
    Friend Function dbCmdSelectCertificadosDeFirmaTotales(ByVal iIdExpediente As Integer, _
                                                          ByVal iIdDocumento As Integer, _
                                                          ByVal dtFecha As Date) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim stSQL As StringBuilder

        Try

            ' The capacity is only a starting size. StringBuilder grows on its own if the text is
            ' longer.
            stSQL = New StringBuilder(1280) '(64 cons * 20 long prom) 

            'Primera select, tab documentos_colegiados **********************************************************
            '
            stSQL.Append("SELECT DISTINCT certificados.id_certificado ")

            ' Each SELECT goes from entity to colegiado and to the certificates that entity owns,
            ' then to the expediente's document link table. The first SELECT uses
            ' documentos_colegiados and the second uses documentos_colegiados_sociedades.
            stSQL.Append("FROM ( ( datos_entidades_entidades ")

            stSQL.Append("INNER JOIN arq_colegiados ON datos_entidades_entidades.id_entidad = ")
            stSQL.Append("ARQ_COLEGIADOS.ID_ENTIDAD ) ")
            stSQL.Append("INNER JOIN certificados ON datos_entidades_entidades.id_entidad = certificados.id_entidad ")
            stSQL.Append(") ")

            stSQL.Append("INNER JOIN documentos_colegiados ON arq_colegiados.id_colegiado = documentos_colegiados.id_colegiado ")

            ' The outer parenthesis opened here closes only after the firma condition. The
            ' document clause in between is self-contained, so leaving it out keeps the
            ' parentheses balanced.
            stSQL.Append("WHERE ( ( ( documentos_colegiados.id_expediente ) = ")
            ' This id is appended as a plain Integer through StringBuilder.Append, not through
            ' QueryLiteral like the other values.
            stSQL.Append(iIdExpediente)
            stSQL.Append(") ")
            ' An iIdDocumento of 0 drops the document filter in both SELECTs, returning
            ' certificates for every document of the expediente.
            If iIdDocumento <> 0 Then
                stSQL.Append(" AND ( ( documentos_colegiados.id_documento ) = ")
                stSQL.Append(iIdDocumento)
                stSQL.Append(") ")
            End If
            ' Only link rows marked with firma = 1 count, so colegiados linked to the document
            ' without that mark add no certificates.
            stSQL.Append(" AND ( ( documentos_colegiados.firma ) = ")
            stSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(1))
            stSQL.Append(") ) ")
            ' Both bounds include dtFecha. A certificate valid from S to E is returned when S <=
            ' dtFecha <= E, including on day S or day E itself.
            stSQL.Append(" AND ( fecha_inicio_validez <= " & Database("DBCentral").QueryLiteral.FromDateTime(dtFecha) & ") ")
            stSQL.Append(" AND ( fecha_fin_validez >= " & Database("DBCentral").QueryLiteral.FromDateTime(dtFecha) & " )")
            ' UNION, without ALL, removes duplicates, so a certificate found through both the
            ' colegiado and the sociedad link comes back once.
            stSQL.Append("UNION ")

            'Segunda tab documentos colegiados sociedades ********************************************************
            '
            stSQL.Append("SELECT DISTINCT certificados.id_certificado ")

            stSQL.Append("FROM ( ( datos_entidades_entidades ")
            stSQL.Append("INNER JOIN arq_colegiados ON datos_entidades_entidades.id_entidad = ")
            stSQL.Append("ARQ_COLEGIADOS.ID_ENTIDAD ) ")
            stSQL.Append("INNER JOIN certificados ON datos_entidades_entidades.id_entidad = certificados.id_entidad ")
            stSQL.Append(") ")
            ' This second branch repeats the first with the sociedades link table, so its filters
            ' on document, firma and validity dates must stay the same.
            stSQL.Append("INNER JOIN documentos_colegiados_sociedades ON arq_colegiados.id_colegiado ")
            stSQL.Append("= documentos_colegiados_sociedades.id_colegiado ")
            ' Here each closing parenthesis of a condition is written at the start of the next
            ' fragment. Tracing it: WHERE ( ( ( expediente ) = n, then optionally ) AND ( (
            ' documento ) = m, then ) AND ( ( firma ) = 1 ) ), which balances whether or not the
            ' document clause is present.
            stSQL.Append("WHERE ( ( ( documentos_colegiados_sociedades.id_expediente ) = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            If iIdDocumento <> 0 Then
                stSQL.Append(") AND ( ( documentos_colegiados_sociedades.id_documento ) = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            End If
            ' This leading ")" closes the expediente or document condition still open from the
            ' fragments above.
            stSQL.Append(") AND ( ( documentos_colegiados_sociedades.firma ) = ")
            stSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(1))
            stSQL.Append(") ) ")
            stSQL.Append(" AND ( fecha_inicio_validez <= " & Database("DBCentral").QueryLiteral.FromDateTime(dtFecha) & ") ")
            stSQL.Append(" AND ( fecha_fin_validez >= " & Database("DBCentral").QueryLiteral.FromDateTime(dtFecha) & " )")

            dbCmd = Database("DBCentral").NewCommand(stSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            stSQL = Nothing
        End Try

        Return dbCmd

    End Function


    ''' <summary>
    ''' Obtiene la fechaFirma del documento
    ''' </summary>
    ''' <param name="iIdExpediente">Id_Expediente del expediente/documento</param>
    ''' <param name="iIdDocumento">Id_Documento del expediente/documento</param>
    ''' <returns>Un IDbCommand con la consulta preparada</returns>
    Friend Function dbCmdSelectFechaFirmaFicheros(ByVal iIdExpediente As Integer, _
                                                  ByVal iIdDocumento As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim stSQL As StringBuilder

        Try

            stSQL = New StringBuilder(882)

            ' MAX with no GROUP BY always returns exactly one row. It is NULL when the document
            ' has no files, no signed elements or no signature instances.
            stSQL.Append("SELECT max(instancias_firmas.ultima_modificacion_fecha) as Fecha_Firma_Documento ")

            ' Goes from the document structure to its files, then to the signed element of each
            ' file, then to every signature instance of that element, so the date is the latest
            ' change across all files of the document.
            stSQL.Append("FROM (((estructura_documental ")
            stSQL.Append("INNER JOIN estructura_documental_archivos ON estructura_documental.id_estructura ")
            stSQL.Append("= estructura_documental_archivos.id_estructura) ")
            stSQL.Append("INNER JOIN archivos ON estructura_documental_archivos.id_archivo ")
            stSQL.Append("= archivos.id_archivo) ")
            stSQL.Append("INNER JOIN elementos_firmados ON archivos.id_elemento_firmado ")
            stSQL.Append("= elementos_firmados.id_elemento_firmado) ")
            stSQL.Append("INNER JOIN instancias_firmas ON elementos_firmados.id_elemento_firmado ")
            stSQL.Append("= instancias_firmas.id_elemento_firmado ")

            stSQL.Append("WHERE ( estructura_documental.id_expediente = ")
            stSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            stSQL.Append(" ) ")

            stSQL.Append("AND ( estructura_documental.id_documento = ")
            stSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            stSQL.Append(" ) ")

            dbCmd = Database("DBCentral").NewCommand(stSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            stSQL = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Picks the query text for the provider, because the concatenation that builds the full name
    ''' is written differently in SQL Server than in Access/OleDB.
    ''' </summary>
    Friend Function dbCmdSelectDatosFirmantes(ByVal sIdCertificadosDeFirmaTotales As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Try

            ' Every provider other than SQL Server gets the OleDB version.
            If Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SQLServer Then
                dbCmd = dbCmdSelectDatosFirmantesSqlServer(sIdCertificadosDeFirmaTotales)
            Else
                dbCmd = dbCmdSelectDatosFirmantesOleDB(sIdCertificadosDeFirmaTotales)
            End If

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Uses Access syntax: bracketed column names, &amp; for concatenation and double-quoted string
    ''' literals.
    ''' </summary>
    Friend Function dbCmdSelectDatosFirmantesOleDB(ByVal sIdCertificadosDeFirmaTotales As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim stSQL As StringBuilder

        Try

            stSQL = New StringBuilder(296)

            ' The doubled quotes in the VB string give single " characters in the SQL, so the text
            ' reads [nombre] & " " & [apellido1] & " " & [apellido2].
            stSQL.Append("SELECT certificados.id_certificado , [nombre] & "" "" & [apellido1] & "" """)
            stSQL.Append(" & [apellido2] AS NombreCompletoColegiado ")
            stSQL.Append("FROM datos_entidades_personas ")
            stSQL.Append("INNER JOIN certificados ON datos_entidades_personas.id_entidad = certificados.id_entidad ")
            ' The id list goes into the IN clause exactly as written. It must be a comma-separated
            ' list with at least one numeric id. For example "12,15" gives IN (12,15), while an
            ' empty string gives IN (), which is not valid SQL.
            stSQL.Append("WHERE certificados.id_certificado IN (" & sIdCertificadosDeFirmaTotales & ") ")
            stSQL.Append("ORDER BY nombre ")

            dbCmd = Database("DBCentral").NewCommand(stSQL.ToString())
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            stSQL = Nothing
        End Try

        Return dbCmd

    End Function
    ''' <summary>
    ''' The T-SQL version of the OleDB query, with + and single-quoted spaces. It must return the
    ''' same columns in the same order.
    ''' </summary>
    Friend Function dbCmdSelectDatosFirmantesSqlServer(ByVal sIdCertificadosDeFirmaTotales As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim stSQL As StringBuilder

        Try

            stSQL = New StringBuilder(296)

            stSQL.Append("SELECT certificados.id_certificado , nombre + ' ' + apellido1 + ' '")
            stSQL.Append(" + apellido2 AS NombreCompletoColegiado ")
            stSQL.Append("FROM datos_entidades_personas ")
            stSQL.Append("INNER JOIN certificados ON datos_entidades_personas.id_entidad = certificados.id_entidad ")
            ' The list is inserted unchanged here too, so the same rule applies: a non-empty,
            ' comma-separated list of ids.
            stSQL.Append("WHERE certificados.id_certificado IN (" & sIdCertificadosDeFirmaTotales & ") ")
            ' Rows are sorted by first name, not by certificate id, so callers should not assume
            ' the order of the id list is kept.
            stSQL.Append("ORDER BY nombre ")

            dbCmd = Database("DBCentral").NewCommand(stSQL.ToString())
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            stSQL = Nothing
        End Try

        Return dbCmd

    End Function
#End Region

#Region "Consultas sobre documentos relacionados"

    ''' <summary>
    ''' Construye el IDbCommand con la consulta SQL que recupera el identificador de relación
    ''' con documentos para el conjunto de identificadores de expediente y documento dados.
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador de expediente</param>
    ''' <param name="iIdDocumento">Identificador de documento</param>
    ''' <returns>
    ''' La consulta podrá retornar más de una fila que corresponderán a cada identificador
    ''' de relación con los documentos definidos en la tabla DOCUMENTOS_RELACIONADOS.
    ''' </returns>
    Friend Function dbCmdSelectIdRelacion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCmdIdRelacion As IDbCommand
        Dim stSQL As StringBuilder

        Try
            stSQL = New StringBuilder(572)  '(26 cons * 22 long prom)

            'Construimos la consulta para obtener el identificador de relación con documentos
            '
            stSQL.Append("SELECT documentos_relacionados.id_tipo_relacion , documentos_relacionados.id_expediente ")
            ' Besides the relation type, the row also returns the expediente and the related
            ' document id, so callers can tell which relation each row comes from when there is
            ' more than one.
            stSQL.Append(", documentos_relacionados.id_documento_rel ")
            stSQL.Append("FROM documentos ")
            ' The INNER JOIN on the documentos row keyed by id_documento means a relation is
            ' returned only if its base document exists.
            stSQL.Append("INNER JOIN documentos_relacionados ON documentos.id_expediente = documentos_relacionados.id_expediente ")
            stSQL.Append("AND documentos.id_documento = documentos_relacionados.id_documento ")
            stSQL.Append("WHERE ( documentos_relacionados.id_expediente = ")
            stSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' The filter matches the given document against id_documento_rel, the related side of
            ' the link. So it finds relations in which this document is the one referred to, not
            ' relations it points to.
            stSQL.Append(" ) AND ( documentos_relacionados.id_documento_rel = ")
            stSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            stSQL.Append(" ) ")

            dbCmdIdRelacion = Database("DBCentral").NewCommand(stSQL.ToString())

        Catch ex As Exception
            If Not dbCmdIdRelacion Is Nothing Then
                dbCmdIdRelacion.Dispose()
                dbCmdIdRelacion = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            stSQL = Nothing
        End Try

        Return dbCmdIdRelacion
    End Function

#End Region

#Region "Consultas sobre documentos"

    ''' <summary>
    ''' Construye el IDbCommand con la consulta SQL que recupera el identificador de tipo de trabajo
    ''' para el conjunto de identificadores de expediente y documento dados.
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador de expediente</param>
    ''' <param name="iIdDocumento">Identificador de documento</param>
    ''' <returns>
    ''' La consulta retornará una sola fila o no retornará filas que corresponderán
    ''' al identificador de tipo de trabajo de la tabla DOCUMENTOS.
    ''' </returns>
    Friend Function dbCmdSelectTipoTrabajo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCmdTipoTrabajo As IDbCommand
        Dim stSQL As StringBuilder

        Try
            stSQL = New StringBuilder(233)  '(09 cons * 25 long prom)

            'Construimos la consulta para obtener el identificador del tipo de trabajo
            '
            stSQL.Append("SELECT id_tipo_trabajo ")
            ' Filters on the whole key, expediente plus document, so at most one documentos row
            ' matches.
            stSQL.Append("FROM documentos ")
            stSQL.Append("WHERE id_expediente = ")
            stSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            stSQL.Append(" ")
            stSQL.Append("AND id_documento = ")
            stSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            stSQL.Append(" ")

            dbCmdTipoTrabajo = Database("DBCentral").NewCommand(stSQL.ToString())

        Catch ex As Exception
            If Not dbCmdTipoTrabajo Is Nothing Then
                dbCmdTipoTrabajo.Dispose()
                dbCmdTipoTrabajo = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            stSQL = Nothing
        End Try

        Return dbCmdTipoTrabajo
    End Function

#End Region

#Region "Consultas para la tipología de expedientes"

    ''' <summary>
    ''' Returns every typology row of the expediente, so an expediente with several typologies gives
    ''' several rows. The INNER JOIN gives none for an expediente that does not exist or has no
    ''' typology.
    ''' </summary>
    Friend Function dbCmdSelectTipologia(ByVal iIdExpediente As Integer) As IDbCommand
        Dim dbCmdTipologia As IDbCommand
        Dim stSQL As StringBuilder

        Try
            stSQL = New StringBuilder(285)  '(08 cons * 25 long prom)

            'Construimos la consulta para obtener el identificador de la tipologia
            '
            stSQL.Append("SELECT expedientes_tipologias.id_tipologia ")
            stSQL.Append("FROM expedientes ")
            stSQL.Append("INNER JOIN expedientes_tipologias ON expedientes.id_expediente = expedientes_tipologias.id_expediente ")
            stSQL.Append("WHERE expedientes.id_expediente = ")
            stSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            stSQL.Append(" ")

            dbCmdTipologia = Database("DBCentral").NewCommand(stSQL.ToString())

        Catch ex As Exception
            If Not dbCmdTipologia Is Nothing Then
                dbCmdTipologia.Dispose()
                dbCmdTipologia = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            stSQL = Nothing
        End Try

        Return dbCmdTipologia
    End Function

    Friend Function dbCmdSelectCodigoGrupoFases(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCmdId As IDbCommand
        Dim stSQL As StringBuilder

        Try

            stSQL = New StringBuilder(497)  '(16 cons * 31 long prom)

            'Construimos la consulta para obtener el identificador del grupo de fases
            '
            stSQL.Append("SELECT DISTINCT documentos_fases_edificacion.grupo , tipos_fases_edificacion.codigo_grupo_fases ")
            stSQL.Append("FROM documentos_fases_edificacion ")
            ' The grupo column is joined to id_fase, so each phase group of the document is
            ' matched to the phase row whose code becomes codigo_grupo_fases.
            stSQL.Append("INNER JOIN tipos_fases_edificacion ON documentos_fases_edificacion.grupo ")
            stSQL.Append("= tipos_fases_edificacion.id_fase ")
            stSQL.Append("WHERE ( documentos_fases_edificacion.id_expediente = ")
            stSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            stSQL.Append(" ")
            stSQL.Append(") AND ( documentos_fases_edificacion.id_documento = ")
            stSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            stSQL.Append(" ")
            ' Sorting by grupo in descending order puts the highest group first. A caller that
            ' reads only the first row gets that group's code, and changing this order changes
            ' which code it gets.
            stSQL.Append(") ORDER BY documentos_fases_edificacion.grupo DESC ")    '"DESC" IMPORTANTE

            dbCmdId = Database("DBCentral").NewCommand(stSQL.ToString())

        Catch ex As Exception
            If Not dbCmdId Is Nothing Then
                dbCmdId.Dispose()
                dbCmdId = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            stSQL = Nothing
        End Try

        Return dbCmdId

    End Function

    ''' <summary>
    ''' Construye el IDbCommand con la consulta SQL que recupera el identificador de tipo de documento
    ''' para el conjunto de identificadores de tipología, tipo de trabajo, documento relacionado y grupo
    ''' de fases que se toman como datos de entrada.
    ''' </summary>
    ''' <param name="iIdTipologia">Identificador de tipología</param>
    ''' <param name="iIdTipoTrabajo">Identificador de tipo de trabajo</param>
    ''' <param name="iIdRelacion">Identificador de relación con documentos</param>
    ''' <param name="sCodigoGrupoFases">Código de grupo de fases</param>
    ''' <returns>
    ''' La consulta retornará una fila con el identificador de tipo de documento de la tabla TIPOS_DOCUMENTOS.
    ''' </returns>
    Friend Function dbCmdSelectTipoDocumento(ByVal iIdTipologia As Integer, ByVal iIdTipoTrabajo As Integer, _
                                             ByVal iIdRelacion As Integer, ByVal sCodigoGrupoFases As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim stSQL As StringBuilder

        Try
            ' Each of the four criteria becomes either an equality or an IS NULL test, so a
            ' tipos_documentos row matches only if all four columns agree, including the columns
            ' that are null.
            stSQL = New StringBuilder(443)  '(10 cons * 30 long prom + 243 tot fix)

            stSQL.Append("SELECT id_tipo_documento ")
            stSQL.Append("FROM tipos_documentos ")
            stSQL.Append("WHERE ( id_tipologia ")
            ' -1 is the marker for "no value" and becomes IS NULL, so a real id of -1 can never be
            ' searched for. For example, tipología 3 with work type and relation -1 gives (
            ' id_tipologia = 3 ) AND ( id_tipo_trabajo IS NULL ) AND ( id_relacion IS NULL ).
            If iIdTipologia <> -1 Then
                stSQL.Append("= " & _
                             Database("DBCentral").QueryLiteral.FromNumber(iIdTipologia) & " ")
            Else
                stSQL.Append("IS NULL ")
            End If
            stSQL.Append(") AND ( id_tipo_trabajo ")
            If iIdTipoTrabajo <> -1 Then
                stSQL.Append("= " & _
                             Database("DBCentral").QueryLiteral.FromNumber(iIdTipoTrabajo) & " ")
            Else
                stSQL.Append("IS NULL ")
            End If
            stSQL.Append(") AND ( id_relacion ")
            If iIdRelacion <> -1 Then
                stSQL.Append("= " & _
                             Database("DBCentral").QueryLiteral.FromNumber(iIdRelacion) & " ")
            Else
                stSQL.Append("IS NULL ")
            End If
            stSQL.Append(") AND ( codigo_grupo_fases ")
            ' For the text code the marker is the string "-1". Any other value is compared with
            ' LIKE, so % or _ in the code act as wildcards, and a code with no wildcards matches
            ' just that value.
            If sCodigoGrupoFases <> "-1" Then
                stSQL.Append("LIKE " & _
                             Database("DBCentral").QueryLiteral.FromString(sCodigoGrupoFases) & " ")
            Else
                stSQL.Append("IS NULL ")
            End If
            ' Closes the last condition. The query can still return no rows if no type has that
            ' exact combination, so callers should not assume one row.
            stSQL.Append(") ")

            dbCmd = Database("DBCentral").NewCommand(stSQL.ToString())

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            stSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' The shortest overload. It passes -1 so no documentation group filter is applied, and False
    ''' for bOpcionales, so only mandatory entries are requested.
    ''' </summary>
    Friend Function dbCmdSelectGruposDocumentales(ByVal iIdTipoDocumento As Integer, ByVal iIdIdioma As Integer, Optional ByVal iModalidadPresentacion As Byte = 0) As IDbCommand
        Try
            ' For the modality, 0 is passed on, which the full overload turns into
            ' modalidad_presentacion IS NULL, not into "any modality".
            Return dbCmdSelectGruposDocumentales(iIdTipoDocumento, -1, iIdIdioma, False, iModalidadPresentacion)
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Passes bTodas = False, so the opcional filter chosen by bOpcionales is always applied by
    ''' this overload.
    ''' </summary>
    Friend Function dbCmdSelectGruposDocumentales(ByVal iIdTipoDocumento As Integer, ByVal iIdGrupoDocumental As Integer, ByVal iIdIdioma As Integer, ByVal bOpcionales As Boolean, Optional ByVal iModalidadPresentacion As Byte = 0) As IDbCommand
        Try
            Return dbCmdSelectGruposDocumentales(iIdTipoDocumento, iIdGrupoDocumental, iIdIdioma, bOpcionales, False, iModalidadPresentacion)
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <param name="iIdIdioma">identificador del idioma actual</param>
    Friend Function dbCmdSelectTipoDocumentacion(ByVal iIdDocumentacion As Integer, ByVal iIdIdioma As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim stSQL As StringBuilder
        Try
            stSQL = New StringBuilder(326)  'De Confianza
            ' SELECT * returns the columns of both joined tables, so id_documentacion appears
            ' twice in the result.
            stSQL.Append("SELECT * ")
            stSQL.Append(" FROM tipos_documentacion INNER JOIN tipos_documentacion_idiomas on tipos_documentacion.id_documentacion=tipos_documentacion_idiomas.id_documentacion ")
            stSQL.Append(" WHERE tipos_documentacion.id_documentacion = " & _
                                         Database("DBCentral").QueryLiteral.FromNumber(iIdDocumentacion) & " ")
            ' The unqualified id_idioma is resolved by the database against the joined tables. It
            ' narrows the result to the translation in the requested language.
            stSQL.Append(" AND id_idioma = " & _
                                         Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            dbCmd = Database("DBCentral").NewCommand(stSQL.ToString())
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            stSQL = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <param name="iIdTipoDocumento">identificador del tipo de documento</param>
    ''' <param name="iIdGrupoDocumental">identificador del grupo documental (-1 si no hay ninguno)</param>
    ''' <param name="iIdIdioma">identificador del idioma actual</param>
    ''' <param name="bOpcionales">indica si hay que devolver solo los documentos opcionales (true) o todos los documentos obligatorios (false)</param>
    Friend Function dbCmdSelectGruposDocumentales(ByVal iIdTipoDocumento As Integer, ByVal iIdGrupoDocumental As Integer, ByVal iIdIdioma As Integer, ByVal bOpcionales As Boolean, ByVal bTodas As Boolean, ByVal iModalidadPresentacion As Byte) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim stSQL As StringBuilder
        Try
            stSQL = New StringBuilder(1692)  '33 cons * 36 long prom + 48 fix
            ' Each row pairs a documentation group with one documentation item, with its order,
            ' the group and item names in the requested language, and the flags for format,
            ' signatures, attached files and limits that describe how that item is presented.
            stSQL.Append("SELECT DISTINCT tipos_documentos_grupos_documentales.id_grupo_documental as id_grupo_documental , tipos_grupos_documentales_documentacion.id_documentacion as id_documentacion ,tipos_grupos_documentales_documentacion.orden as orden ")
            stSQL.Append(", tipos_grupos_documentales_idiomas.nombre AS nombregd , tipos_grupos_documentales.observaciones  ")
            stSQL.Append("AS observacionesgd , tipos_grupos_documentales_documentacion.opcional as opcional ")
            stSQL.Append(", tipos_grupos_documentales_documentacion.visible as visible , tipos_documentacion_idiomas.nombre ")
            stSQL.Append("AS nombredoc , tipos_documentacion.formato_digital as digital, tipos_documentacion.formato_fisico as fisico, nivel_documentacion, firma_arquitectos, firma_otros_tecnicos, archivo_requerido, Id_Documentacion_Padre, carpeta_contraida, Permite_Anexar_archivos, Permitir_archivos_no_firmados, permitir_archivos_protegidos, Descripcion_Contenido_Carpeta, numero_maximo_archivos_permitidos, proporcion_tamanho_maximo_archivos, requiere_firma_tortafen ")

            ' Goes from document type to documentation group, then to the group's translated name,
            ' the documentation in that group, the documentation itself and its translated name,
            ' with a final LEFT JOIN to the per-group translations of each item.
            stSQL.Append(" FROM (((((tipos_documentos_grupos_documentales INNER JOIN tipos_grupos_documentales ON tipos_documentos_grupos_documentales.Id_Grupo_Documental = tipos_grupos_documentales.Id_Grupo_Documental) ")
            stSQL.Append(" INNER JOIN tipos_grupos_documentales_idiomas ON tipos_grupos_documentales.Id_Grupo_Documental = tipos_grupos_documentales_idiomas.Id_Grupo_Documental) ")
            stSQL.Append(" INNER JOIN tipos_grupos_documentales_documentacion ON tipos_grupos_documentales.Id_Grupo_Documental = tipos_grupos_documentales_documentacion.Id_Grupo_Documental) ")
            stSQL.Append(" INNER JOIN tipos_documentacion ON tipos_grupos_documentales_documentacion.Id_Documentacion = tipos_documentacion.Id_Documentacion) INNER JOIN tipos_documentacion_idiomas ")
            stSQL.Append(" ON tipos_documentacion.Id_Documentacion = tipos_documentacion_idiomas.Id_Documentacion) LEFT JOIN TIPOS_Grupos_Documentales_Documentacion_Idiomas ")
            stSQL.Append(" ON (tipos_grupos_documentales_documentacion.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion_Idiomas.Id_Documentacion) ")
            stSQL.Append(" AND (tipos_grupos_documentales_documentacion.Id_Grupo_Documental = TIPOS_Grupos_Documentales_Documentacion_Idiomas.Id_Grupo_Documental) ")


            ' The language is applied to the group name and the documentation name, and later also
            ' to the per-group item translation, so every text returned is in iIdIdioma.
            stSQL.Append("WHERE ( tipos_grupos_documentales_idiomas.id_idioma = " & _
                         Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")
            stSQL.Append(") AND ( tipos_documentacion_idiomas.id_idioma = " & _
                         Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")
            stSQL.Append(") AND ( tipos_documentos_grupos_documentales.id_tipo_documento = ")
            ' The fecha_final IS NULL tests keep only the group-to-documentation links,
            ' documentation types and type-to-group links that are still current.
            stSQL.Append(" " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoDocumento) & " ) AND ( tipos_grupos_documentales_documentacion.fecha_final ")
            stSQL.Append("IS NULL ) AND ( tipos_documentacion.fecha_final IS NULL ) ")
            stSQL.Append(" AND ( tipos_documentos_grupos_documentales.fecha_final IS NULL )   ")
            ' -1 means "all groups of the type". Any other value keeps only that group.
            If iIdGrupoDocumental <> -1 Then
                stSQL.Append(" AND ( tipos_documentos_grupos_documentales.id_grupo_documental = " & _
                            Database("DBCentral").QueryLiteral.FromNumber(iIdGrupoDocumental) & ")")
            End If

            ' Because this condition is in the WHERE clause, rows without an entry in the
            ' LEFT-joined translation table for this language are dropped, just as with an inner
            ' join.
            stSQL.Append(" AND ( tipos_grupos_documentales_documentacion_idiomas.id_idioma = " & _
                        Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & ") ")
            ' With bTodas set, mandatory and optional entries are both returned. Otherwise
            ' bOpcionales picks one side.
            If Not bTodas Then
                If bOpcionales Then
                    stSQL.Append(" AND  (opcional>=1) ")
                Else
                    ' A null in opcional counts as mandatory, so such rows appear with the
                    ' mandatory set and never with the optional one.
                    stSQL.Append(" AND  (opcional=0 or opcional is null) ")
                End If

            End If
            ' The modality is either matched exactly or, when it is 0, required to be null. Rows
            ' with a modality set are never returned for 0.
            If iModalidadPresentacion > 0 Then
                stSQL.Append(" AND ( tipos_documentos_grupos_documentales.modalidad_presentacion = " & _
                               Database("DBCentral").QueryLiteral.FromNumber(iModalidadPresentacion) & ") ")
            Else
                stSQL.Append(" AND ( tipos_documentos_grupos_documentales.modalidad_presentacion is null )  ")
            End If
            ' Both branches sort by nivel_documentacion and then by the item's order within the
            ' group. The strings differ only by one space.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                stSQL.Append(" order by nivel_documentacion, tipos_grupos_documentales_documentacion.orden ")
            Else
                stSQL.Append(" order by nivel_documentacion,tipos_grupos_documentales_documentacion.orden ")
            End If

            dbCmd = Database("DBCentral").NewCommand(stSQL.ToString())
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            stSQL = Nothing
        End Try
        Return dbCmd
    End Function

#End Region

End Module
