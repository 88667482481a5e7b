' Builds unexecuted IDbCommand objects on the "DBCentral" database that read the colegiados,
' profesionales and encargantes attached to documents of an expediente, plus the functions and
' encargante history for them. Two dispatchers read the database's CurrentDBProvider and route SQL
' Server to builders that use COALESCE and CONVERT, and every other provider to OleDb builders
' written with Iif and IsNull. Each builder assembles SQL text in a StringBuilder, inlines the
' integer ids, and hands the text to NewCommand. On any failure it logs the exception and throws
' LogSavedException. Callers receive the command without it being run and must execute and dispose
' it themselves.
Option Strict Off
Option Explicit On

Imports System.Web
Imports System.Data.SqlClient
Imports System.Configuration
Imports ModDat = SolteVan.ComponentesDeServidor
Imports IDbCommand = System.Data.IDbCommand
Imports ModGen = Generic
Imports ModExp = SolteVan.ComponentesDeServidor.Expedientes
Imports ModSeg = SolteVan.ComponentesDeServidor.Seguridad
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Partial Public Module Consultas

#Region " Comandos DocumentosColegiados - Recuperaciones "

#Region " Funciones Privadas "

    ''' <summary>
    ''' Returns at most the rows linking one colegiado to documents of one expediente. With
    ''' iIdDocumento at 0 or below, the document filter is left out and every document of the
    ''' expediente is matched. The name column is built by COALESCE: under SQL Server's default null
    ''' concatenation, any null person part nulls the whole "A B, C" string, so an entity with no
    ''' persona row falls back to the organismo name.
    ''' </summary>
    Friend Function dbCmdSelectColegiadoEnDocumentoSqlServer(ByVal iIdColegiado As Int32, _
                                                 ByVal iIdExpediente As Int32, _
                                                 ByVal iIdDocumento As Int32) As IDbCommand

        Dim sbSql As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try

            'Montamos el comando SQL
            sbSql = New System.Text.StringBuilder(986)
            ' Example: apellido1 'A', apellido2 'B' and nombre 'C' give 'A B, C'. If apellido2 is
            ' NULL, the concatenation is NULL and datos_entidades_organismos.nombre is returned
            ' instead.
            sbSql.Append("SELECT arq_colegiados.id_colegiado_actual, COALESCE(datos_entidades_personas.apellido1 + ")
            sbSql.Append("' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre,datos_entidades_organismos.nombre) as nombre")
            sbSql.Append(", documentos_colegiados.porcentaje")
            sbSql.Append(",  documentos_colegiados.id_gestion_cobro, arq_colegiados.Id_Entidad as id_entidad, id_canal ")
            ' Both entity tables are LEFT JOINed so a colegiado appears whether its entity is an
            ' organismo or a persona. Documentos_Colegiados must match Documentos on both
            ' id_documento and id_expediente, because a document id is only meaningful within its
            ' expediente.
            sbSql.Append(" FROM Documentos INNER JOIN (((ARQ_Colegiados LEFT JOIN DATOS_ENTIDADES_Organismos ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) ")
            sbSql.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad) INNER JOIN Documentos_Colegiados ")
            sbSql.Append(" ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado) ON (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) ")
            sbSql.Append(" AND (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente) ")
            sbSql.Append("WHERE documentos.id_expediente = ")
            sbSql.Append(iIdExpediente)
            ' Only positive ids filter; 0 and negatives both mean "all documents of the
            ' expediente".
            If iIdDocumento > 0 Then
                sbSql.Append(" AND documentos.id_documento = ")
                sbSql.Append(iIdDocumento)
            End If
            sbSql.Append(" AND documentos_colegiados.id_colegiado= ")
            sbSql.Append(iIdColegiado)

            'Creamos el comando
            dbCmd = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSql.ToString)

        Catch ex As Exception

            ' Disposes a command if one was created before the failure, so the caller never
            ' receives a half-built command.
            If Not dbCmd Is Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            ' The original exception is written only to the log file. It is not passed to the new
            ' LogSavedException, so callers see only that an error was logged.
            ModGen.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New ModGen.Log.LogSavedException

        Finally

            sbSql = Nothing

        End Try

        ' The command is returned unexecuted, and the caller becomes responsible for running and
        ' disposing it.
        Return dbCmd

    End Function

    ''' <summary>
    ''' Lists every colegiado on documents of an expediente in OleDb syntax. The column set is wider
    ''' than the single-colegiado query and includes Firma, nif and the expediente/document ids.
    ''' Funciones, Funcion, id_Sociedad and id_funcion are returned as fixed values ('' , '', 0, -1)
    ''' rather than read from tables. Unlike the SQL Server builder above, id_colegiado itself is
    ''' aliased as id_colegiado_actual.
    ''' </summary>
    Friend Function dbCmdSelectColegiadosDeDocumentoOleDB(ByVal iIdExpediente As Int32, _
                                             ByVal iIdDocumento As Int32) As IDbCommand

        Dim sbSql As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try

            'Montamos el comando SQL
            sbSql = New System.Text.StringBuilder(986)
            sbSql.Append("SELECT arq_colegiados.id_colegiado AS id_colegiado_actual  ")
            ' When there is no organismo name, the name is built from nombre, apellido1 and
            ' apellido2.
            sbSql.Append(", iif ( isnull(datos_entidades_organismos.nombre), datos_entidades_personas.nombre + ' ' + datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.apellido2 ")
            ' Iif picks the persona name in "nombre apellido1 apellido2" order when the organismo
            ' name is null. This order differs from the "apellido1 apellido2, nombre" form used by
            ' the other colegiado queries.
            sbSql.Append(" , datos_entidades_organismos.nombre ")
            sbSql.Append(") AS nombre , ")
            sbSql.Append("  '' as Funciones , documentos_colegiados.porcentaje , documentos_colegiados.Firma,")
            sbSql.Append(" '' as Funcion, documentos_colegiados.id_gestion_cobro, arq_colegiados.Id_Entidad as id_entidad,0 as id_Sociedad,arq_colegiados.id_Tipo_colegiado, -1 as id_funcion, nif, documentos_colegiados.id_expediente, documentos_colegiados.id_documento ")
            ' DATOS_ENTIDADES_Entidades is INNER JOINed, so colegiados whose entity has no row
            ' there are dropped. Organismos and Personas are only LEFT JOINed. The nested
            ' parentheses follow the Jet/Access requirement for more than one join.
            sbSql.Append(" FROM ((DATOS_ENTIDADES_Entidades INNER JOIN (Documentos INNER JOIN (ARQ_Colegiados INNER JOIN Documentos_Colegiados ")
            sbSql.Append(" ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado) ")
            sbSql.Append(" ON (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) AND (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente)) ")
            sbSql.Append(" ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad) ")
            sbSql.Append(" LEFT JOIN DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) ")
            sbSql.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")

            sbSql.Append("WHERE documentos.id_expediente = ")
            sbSql.Append(iIdExpediente)
            ' Any nonzero id filters, including negatives; only 0 selects all documents. This
            ' differs from the "> 0" test in the single-colegiado builders.
            If iIdDocumento <> 0 Then
                sbSql.Append(" AND documentos.id_documento = ")
                sbSql.Append(iIdDocumento)
            End If

            'Creamos el comando
            dbCmd = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSql.ToString)

        Catch ex As Exception

            If Not dbCmd Is Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            ModGen.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New ModGen.Log.LogSavedException

        Finally

            sbSql = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' OleDb counterpart of the SQL Server single-colegiado query, with the same filters and the
    ''' same rule of "&gt; 0" to filter by document. Iif(IsNull(...)) replaces COALESCE because
    ''' Jet's + operator also propagates Null. The persona string is therefore built twice: once to
    ''' test it and once to return it.
    ''' </summary>
    Friend Function dbCmdSelectColegiadoEnDocumentoOleDB(ByVal iIdColegiado As Int32, _
                                                 ByVal iIdExpediente As Int32, _
                                                 ByVal iIdDocumento As Int32) As IDbCommand

        Dim sbSql As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try

            'Montamos el comando SQL
            sbSql = New System.Text.StringBuilder(986)
            ' Example: apellido1 'A', apellido2 NULL, nombre 'C' makes the tested expression Null,
            ' so the organismo name is returned. With all three present, the result is 'A B, C'.
            sbSql.Append("SELECT arq_colegiados.id_colegiado_actual, Iif(IsNull(datos_entidades_personas.apellido1 + ")
            sbSql.Append("' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre)")
            sbSql.Append(",datos_entidades_organismos.nombre,")
            sbSql.Append("datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre) as nombre")
            sbSql.Append(", documentos_colegiados.porcentaje ")
            sbSql.Append(", documentos_colegiados.id_gestion_cobro , arq_colegiados.Id_Entidad as id_entidad, id_canal ")
            sbSql.Append(" FROM Documentos INNER JOIN (((ARQ_Colegiados LEFT JOIN DATOS_ENTIDADES_Organismos ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) ")
            sbSql.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad) INNER JOIN Documentos_Colegiados ")
            sbSql.Append(" ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado) ON (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) ")
            sbSql.Append(" AND (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente) ")
            sbSql.Append("WHERE documentos.id_expediente = ")
            sbSql.Append(iIdExpediente)
            If iIdDocumento > 0 Then
                sbSql.Append(" AND documentos.id_documento = ")
                sbSql.Append(iIdDocumento)
            End If
            sbSql.Append(" AND documentos_colegiados.id_colegiado= ")
            sbSql.Append(iIdColegiado)

            'Creamos el comando
            dbCmd = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSql.ToString)

        Catch ex As Exception

            If Not dbCmd Is Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            ModGen.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New ModGen.Log.LogSavedException

        Finally

            sbSql = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Returns the open functions held on one document by colegiados of one entity. It combines
    ''' functions held individually with those held through a sociedad. All three filters are
    ''' unconditional, so a document id of 0 matches only rows whose Id_Documento is 0. Numbers are
    ''' rendered with QueryLiteral.FromNumber instead of being appended directly.
    ''' </summary>
    Friend Function dbCmdSelectFuncionesColegiadoDocumento(ByVal iIdExpediente As Int32, _
                                                    ByVal iIdDocumento As Int32, _
                                                    ByVal iIdEntidad As Int32) As IDbCommand

        Dim sbSql As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try

            'Montamos el comando SQL
            sbSql = New System.Text.StringBuilder

            'Funciones para colegiados individuales
            sbSql.Append("SELECT Documentos_Colegiados_Funciones.Id_Expediente, Documentos_Colegiados_Funciones.Id_Documento, ARQ_Colegiados.Id_Entidad, Documentos_Colegiados_Funciones.Id_Funcion ")
            sbSql.Append("FROM Documentos_Colegiados_Funciones ")
            sbSql.Append("INNER JOIN ARQ_Colegiados ON Documentos_Colegiados_Funciones.Id_Colegiado = ARQ_Colegiados.Id_Colegiado ")
            ' The nested parentheses only group the three equality tests; the condition is a plain
            ' AND of expediente, document and entity.
            sbSql.Append("WHERE (((Documentos_Colegiados_Funciones.Id_Expediente) = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSql.Append(") AND ((Documentos_Colegiados_Funciones.Id_Documento)=" & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbSql.Append(") AND ((ARQ_Colegiados.Id_Entidad)=" & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & "))")
            ' Only rows without fecha_final count, so functions that have been closed are
            ' excluded.
            sbSql.Append(" AND Documentos_Colegiados_Funciones.fecha_final is null ")
            ' UNION, not UNION ALL, removes duplicates. A function held both individually and
            ' through a sociedad for the same four columns is returned once.
            sbSql.Append("UNION ")

            'Funciones para colegiados de una sociedad
            sbSql.Append("SELECT Documentos_Colegiados_Sociedades_Funciones.Id_Expediente, Documentos_Colegiados_Sociedades_Funciones.Id_Documento, ARQ_Colegiados.Id_Entidad, Documentos_Colegiados_Sociedades_Funciones.Id_Funcion ")
            sbSql.Append("FROM Documentos_Colegiados_Sociedades_Funciones ")
            sbSql.Append("INNER JOIN ARQ_Colegiados ON Documentos_Colegiados_Sociedades_Funciones.Id_Colegiado = ARQ_Colegiados.Id_Colegiado ")
            sbSql.Append("WHERE (((Documentos_Colegiados_Sociedades_Funciones.Id_Expediente) = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSql.Append(") AND ((Documentos_Colegiados_Sociedades_Funciones.Id_Documento)=" & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbSql.Append(") AND ((ARQ_Colegiados.Id_Entidad)=" & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & "))")
            ' Both halves of the UNION must keep the same four columns in the same order, so a
            ' change to one SELECT list must be mirrored in the other.
            sbSql.Append(" AND Documentos_Colegiados_Sociedades_Funciones.fecha_final is null ")

            'Creamos el comando
            dbCmd = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSql.ToString)

        Catch ex As Exception

            If Not dbCmd Is Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            ModGen.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New ModGen.Log.LogSavedException

        Finally

            sbSql = Nothing

        End Try

        Return dbCmd

    End Function


#Region "Encargantes y Profesionales"

    ''' <summary>
    ''' Comando para la recuperación de los encargantes de un documento
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <returns></returns>
    Friend Function dbCmdSelectEncargantesDocumento(ByVal iIdExpediente As Int32, _
                                        ByVal iIdDocumento As Int32, _
                                        Optional ByVal bSoloEncargantes As Boolean = False) As IDbCommand

        Try

            ' Only SqlServer gets the SQL Server text; every other provider value, including any
            ' added later, falls to the OleDb builder.
            Select Case Generic.Databases.Database.Item("DBCentral").CurrentDBProvider

                Case Generic.Databases.Database.SupportedDBProviders.SqlServer

                    Return dbCmdSelectEncargantesDocumentoSqlServer(iIdExpediente, iIdDocumento, bSoloEncargantes)

                Case Else

                    Return dbCmdSelectEncargantesDocumentoOleDb(iIdExpediente, iIdDocumento, bSoloEncargantes)

            End Select

        Catch ex As Exception
            ' Exceptions from the builders, which arrive already logged as LogSavedException, are
            ' logged again here and replaced with a new LogSavedException.
            ModGen.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New ModGen.Log.LogSavedException

        End Try

    End Function
    ''' <summary>
    ''' Comando para la recuperación de los profesionales de un documento
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <returns></returns>
    Friend Function dbCmdSelectProfesionalesDocumento(ByVal iIdExpediente As Int32, _
                                                      ByVal iIdDocumento As Int32) As IDbCommand

        Try

            ' Same provider dispatch as for encargantes: SqlServer, or else the OleDb builder.
            Select Case Generic.Databases.Database.Item("DBCentral").CurrentDBProvider

                Case Generic.Databases.Database.SupportedDBProviders.SqlServer

                    Return dbCmdSelectProfesionalesDocumentoSqlServer(iIdExpediente, iIdDocumento)

                Case Else

                    Return dbCmdSelectProfesionalesDocumentoOleDb(iIdExpediente, iIdDocumento)

            End Select

        Catch ex As Exception
            ModGen.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New ModGen.Log.LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Comando para la recuperación de un profesional de un documento
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <returns></returns>
    Friend Function dbCmdSelectProfesionalEnDocumento(ByVal iIdProfesional As System.Int32, _
                                                        ByVal iIdExpediente As System.Int32, _
                                                        ByVal iIdDocumento As System.Int32) As IDbCommand

        ' Selects every column of documents_profesionales for one profesional on one document of
        ' one expediente. All three filters are unconditional, so 0 is treated as a literal id.
        Dim dbCmd As IDbCommand
        Dim sbSql As System.Text.StringBuilder

        Try

            'Montamos el comando SQL

            sbSql = New System.Text.StringBuilder(286)
            ' SELECT * returns whatever columns the table holds, so the result shape follows the
            ' table definition rather than this code.
            sbSql.Append("SELECT * FROM documentos_profesionales ")
            sbSql.Append("WHERE documentos_profesionales.id_documento = ")
            sbSql.Append(iIdDocumento)
            sbSql.Append(" AND documentos_profesionales.id_expediente = ")
            sbSql.Append(iIdExpediente)
            sbSql.Append(" AND documentos_profesionales.id_profesional= ")
            sbSql.Append(iIdProfesional)


            'Creamos el comando
            dbCmd = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSql.ToString)

        Catch ex As Exception

            If Not dbCmd Is Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            ModGen.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New ModGen.Log.LogSavedException

        Finally

            sbSql = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Comando para la recuperación del histórico de encargantes de un documento
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <returns></returns>
    Friend Function dbCmdSelectEncargantesHistoricoDocumento(ByVal iIdExpediente As Int32, _
                                                             ByVal iIdDocumento As Int32) As IDbCommand

        Dim sbSql As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try

            'Montamos el comando SQL
            sbSql = New System.Text.StringBuilder(2000)
            ' Reads the historic encargantes of one document from Histo_Encargantes_Expediente,
            ' with the same Nombre rule as the current encargantes query. Porcentaje is fixed at
            ' -1 and id_Representante at 0, and no representante rows are added.
            sbSql.Append("SELECT     Histo_Encargantes_Expediente.Id_Encargante,0 as id_Representante,DATOS_ENTIDADES_entidades.Nif,")
            sbSql.Append(" coalesce(DATOS_ENTIDADES_Personas.Apellido1+ ' '+DATOS_ENTIDADES_Personas.Apellido2+', '+DATOS_ENTIDADES_Personas.Nombre,DATOS_ENTIDADES_Organismos.Nombre) as Nombre,")
            sbSql.Append(" -1 as Porcentaje, DATOS_ENTIDADES_ENTIDADES.id_entidad, DATOS_ENTIDADES_Organismos.id_tipo_organismo as TipoOrganismo ")
            ' The RIGHT OUTER JOIN of Personas onto the Histo/Entidades join keeps every history
            ' row that has an entity, whether or not a persona exists. The LEFT JOIN then adds the
            ' organismo name and type when there is one.
            sbSql.Append(" FROM         DATOS_ENTIDADES_Personas RIGHT OUTER JOIN")
            sbSql.Append(" Histo_Encargantes_Expediente INNER JOIN")
            sbSql.Append(" DATOS_ENTIDADES_Entidades ON Histo_Encargantes_Expediente.id_Encargante = DATOS_ENTIDADES_Entidades.Id_Entidad ON ")
            sbSql.Append(" DATOS_ENTIDADES_Personas.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER JOIN")
            sbSql.Append(" DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad")
            sbSql.Append(" WHERE ")
            sbSql.Append(" Histo_Encargantes_Expediente.Id_Expediente = ")
            sbSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' Both the expediente and document filters are always applied here, so iIdDocumento =
            ' 0 does not widen the query.
            sbSql.Append(" AND Histo_Encargantes_Expediente.Id_Documento = ")
            sbSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            dbCmd = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSql.ToString)

        Catch ex As Exception

            If Not dbCmd Is Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            ModGen.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New ModGen.Log.LogSavedException

        Finally

            sbSql = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Builds the SQL Server list of encargantes for a document and, unless bSoloEncargantes is
    ''' True, adds their representantes through a UNION. iIdDocumento = 0 drops the document filter
    ''' in both halves, returning the whole expediente. Encargante rows carry id_Representante 0,
    ''' while representante rows carry the real representante id, an empty Nif and Porcentaje 0.
    ''' </summary>
    Friend Function dbCmdSelectEncargantesDocumentoSqlServer(ByVal iIdExpediente As Int32, _
                                                     ByVal iIdDocumento As Int32, _
                                                     ByVal bSoloEncargantes As Boolean) As IDbCommand

        Dim sbSql As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try

            'Montamos el comando SQL
            sbSql = New System.Text.StringBuilder(2000)
            sbSql.Append("SELECT     Documentos_Encargantes.Id_Encargante,0 as id_Representante,DATOS_ENTIDADES_entidades.Nif,")
            sbSql.Append(" coalesce(DATOS_ENTIDADES_Personas.Apellido1+ ' '+DATOS_ENTIDADES_Personas.Apellido2+', '+DATOS_ENTIDADES_Personas.Nombre,DATOS_ENTIDADES_Organismos.Nombre) as Nombre,")
            ' Porcentaje is converted to decimal(10,3), giving three decimals and at most seven
            ' integer digits. For example, 33.33333 becomes 33.333.
            sbSql.Append(" Convert(decimal(10,3),Documentos_Encargantes.Porcentaje) as Porcentaje,  DATOS_ENTIDADES_ENTIDADES.id_entidad, DATOS_ENTIDADES_Organismos.id_tipo_organismo as TipoOrganismo, documentos_encargantes.Id_Documento  ")
            ' Nombre_Completo uses "nombre apellido1 apellido2" order with trailing blanks
            ' trimmed. With nombre 'C', apellido1 'A' and apellido2 'B', Nombre is 'A B, C' and
            ' Nombre_Completo is 'C A B'.
            sbSql.Append(" ,cOALESCE(RTrim(datos_entidades_personas.Nombre) + ' '+rtrim(datos_entidades_personas.Apellido1) + ' ' + rtrim(datos_entidades_personas.Apellido2), rtrim(datos_entidades_organismos.Nombre))  As Nombre_Completo , documentos_encargantes.id_expediente")
            ' Id_Propietario is added only when the ActivarCEWEB app setting compares equal to 1.
            ' The same test is repeated in the representante half because both sides of a UNION
            ' must have the same number of columns.
            If ConfigurationSettings.AppSettings.Get("ActivarCEWEB") = 1 Then
                sbSql.Append(" ,DATOS_ENTIDADES_Entidades.Id_Propietario ")
            End If
            ' Personas is RIGHT OUTER JOINed onto the Documentos_Encargantes/Entidades join, so
            ' every encargante with an entity row is kept even without a persona.
            sbSql.Append(" FROM         DATOS_ENTIDADES_Personas RIGHT OUTER JOIN")
            sbSql.Append(" Documentos_Encargantes INNER JOIN")
            sbSql.Append(" DATOS_ENTIDADES_Entidades ON Documentos_Encargantes.id_Encargante = DATOS_ENTIDADES_Entidades.Id_Entidad ON ")
            sbSql.Append(" DATOS_ENTIDADES_Personas.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER JOIN")
            sbSql.Append(" DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad")
            sbSql.Append(" WHERE ")
            sbSql.Append(" Documentos_Encargantes.Id_Expediente = ")
            sbSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            If iIdDocumento <> 0 Then
                sbSql.Append(" AND Documentos_Encargantes.Id_Documento = ")
                sbSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            End If
            ' With bSoloEncargantes True the query ends here and only encargantes are returned.
            If Not bSoloEncargantes Then
                sbSql.Append(" union ")
                sbSql.Append(" SELECT      Encargantes_Representantes.id_Encargante, Encargantes_Representantes.id_Representante,'' as Nif,")
                ' Representante names read as 'R-' + name + ' (' + the encargante's NIF + ')'.
                ' Entidades_1 is the encargante's entity, used only for that NIF. Under SQL Server
                ' null concatenation, a null NIF makes this whole Nombre null.
                sbSql.Append(" 'R-'+ coalesce(DATOS_ENTIDADES_Personas.Apellido1+ ' '+DATOS_ENTIDADES_Personas.Apellido2+', '+DATOS_ENTIDADES_Personas.Nombre,DATOS_ENTIDADES_Organismos.Nombre)+ ' ('+DATOS_ENTIDADES_Entidades_1.nif+')' as Nombre,")
                ' id_entidad in these rows is the representante's entity, because
                ' DATOS_ENTIDADES_Entidades is joined on Id_Representante.
                sbSql.Append(" 0 as Porcentaje, DATOS_ENTIDADES_ENTIDADES.id_entidad, DATOS_ENTIDADES_Organismos.id_tipo_organismo as TipoOrganismo, Encargantes_Representantes.Id_Documento ")
                sbSql.Append(" ,cOALESCE(RTrim(datos_entidades_personas.Nombre) + ' '+rtrim(datos_entidades_personas.Apellido1) + ' ' + rtrim(datos_entidades_personas.Apellido2), rtrim(datos_entidades_organismos.Nombre))  As Nombre_Completo,  Encargantes_Representantes.id_expediente ")
                If ConfigurationSettings.AppSettings.Get("ActivarCEWEB") = 1 Then
                    sbSql.Append(" ,DATOS_ENTIDADES_Entidades.Id_Propietario ")
                End If
                sbSql.Append(" FROM         Encargantes_Representantes INNER JOIN")
                sbSql.Append(" DATOS_ENTIDADES_Entidades ON Encargantes_Representantes.Id_Representante = DATOS_ENTIDADES_Entidades.Id_Entidad INNER JOIN")
                sbSql.Append(" DATOS_ENTIDADES_Entidades DATOS_ENTIDADES_Entidades_1 ON ")
                sbSql.Append(" Encargantes_Representantes.Id_Encargante = DATOS_ENTIDADES_Entidades_1.Id_Entidad LEFT OUTER JOIN")
                sbSql.Append(" DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad LEFT OUTER JOIN")
                sbSql.Append(" DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")
                sbSql.Append(" WHERE ")
                ' The representante half repeats the expediente filter and the optional document
                ' filter. Without them, the UNION would pull in representantes from other
                ' expedientes.
                sbSql.Append(" Encargantes_representantes.Id_Expediente = ")
                sbSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
                If iIdDocumento <> 0 Then
                    sbSql.Append(" AND Encargantes_representantes.Id_Documento = ")
                    sbSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
                End If
            End If
            dbCmd = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSql.ToString)

        Catch ex As Exception

            If Not dbCmd Is Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            ModGen.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New ModGen.Log.LogSavedException

        Finally

            sbSql = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' OleDb counterpart of the SQL Server encargantes query. Its result has fewer columns: there
    ''' is no Nombre_Completo, id_expediente or Id_Propietario. Porcentaje is returned without
    ''' rounding. The rows are sorted by id_encargante, which the SQL Server version does not do.
    ''' </summary>
    Friend Function dbCmdSelectEncargantesDocumentoOleDb(ByVal iIdExpediente As Int32, _
                                                 ByVal iIdDocumento As Int32, _
                                                 ByVal bsoloencargantes As Boolean) As IDbCommand

        Dim sbSql As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try

            'Montamos el comando SQL
            sbSql = New System.Text.StringBuilder(2000)
            sbSql.Append("SELECT Documentos_Encargantes.id_Encargante,0 as Id_Representante, ")
            ' A null NIF is returned as a single space instead of Null.
            sbSql.Append(" IIF(IsNull(Datos_Entidades_Entidades.NIF), ' ', Datos_Entidades_Entidades.NIF) as nif, ")
            ' Persona names are joined in "Nombre Apellido1  Apellido2" order, with two spaces
            ' before apellido2. The organismo name takes precedence whenever it is present.
            sbSql.Append(" IIf(IsNull(Datos_Entidades_Organismos.Nombre), DATOS_ENTIDADES_Personas.Nombre+' '+DATOS_ENTIDADES_Personas.Apellido1+'  '+DATOS_ENTIDADES_Personas.Apellido2, Datos_Entidades_Organismos.Nombre) as Nombre, ")
            sbSql.Append(" Documentos_Encargantes.porcentaje, ")
            ' Jet's Iif treats a nonzero number as true and Null as false. A persona row with id
            ' 12 therefore yields 12, and a missing persona row yields the organismo's Id_Entidad.
            sbSql.Append(" iif(DATOS_ENTIDADES_Personas.Id_Entidad,DATOS_ENTIDADES_Personas.Id_Entidad,DATOS_ENTIDADES_Organismos.Id_Entidad) as id_entidad, ")
            sbSql.Append(" DATOS_ENTIDADES_Organismos.id_tipo_organismo as TipoOrganismo,  documentos_encargantes.Id_Documento ")
            ' The parenthesised LEFT JOINs attach the organismo and persona data to the entity
            ' first, and the result is then INNER JOINed to Documentos_Encargantes, as Jet
            ' requires for multiple joins.
            sbSql.Append(" FROM Documentos_Encargantes INNER JOIN ")
            sbSql.Append(" ((DATOS_ENTIDADES_Entidades LEFT JOIN Datos_Entidades_Organismos ")
            sbSql.Append(" ON DATOS_ENTIDADES_Entidades.Id_Entidad = Datos_Entidades_Organismos.Id_Entidad) ")
            sbSql.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad) ")
            sbSql.Append(" ON Documentos_Encargantes.id_Encargante = DATOS_ENTIDADES_Entidades.Id_Entidad ")

            sbSql.Append("WHERE ")
            sbSql.Append("Documentos_Encargantes.Id_Expediente = ")
            sbSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            If iIdDocumento <> 0 Then
                sbSql.Append(" AND Documentos_Encargantes.Id_Documento = ")
                sbSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            End If
            ' The representante half must keep the same number and order of columns as the
            ' encargante half for the UNION to run.
            If Not bsoloencargantes Then
                sbSql.Append(" union ")
                sbSql.Append(" SELECT      Encargantes_Representantes.id_Encargante, Encargantes_Representantes.id_Representante,'' as Nif,")
                ' Same 'R-name (NIF)' form as the SQL Server query, except that a null encargante
                ' NIF becomes a space, so Nombre stays non-null when the name parts are present.
                sbSql.Append(" 'R-'+IIf(IsNull(Datos_Entidades_Organismos.Nombre),DATOS_ENTIDADES_Personas.Nombre+' '+DATOS_ENTIDADES_Personas.Apellido1+'  '+DATOS_ENTIDADES_Personas.Apellido2,Datos_Entidades_Organismos.Nombre)+ ' ('+IIF(IsNull(Datos_Entidades_Entidades_1.NIF), ' ', Datos_Entidades_Entidades_1.NIF)+')'   as Nombre, ")
                sbSql.Append(" 0 as Porcentaje, DATOS_ENTIDADES_ENTIDADES.id_entidad, DATOS_ENTIDADES_Organismos.id_tipo_organismo as TipoOrganismo, Encargantes_Representantes.Id_Documento ")
                ' Entidades_1 is the encargante, joined only to supply the NIF in parentheses. The
                ' unaliased Entidades is the representante, whose organismo or persona name and
                ' id_entidad are returned.
                sbSql.Append(" FROM (((Encargantes_Representantes INNER JOIN ")
                sbSql.Append(" DATOS_ENTIDADES_Entidades AS DATOS_ENTIDADES_Entidades_1 ")
                sbSql.Append(" ON Encargantes_Representantes.Id_Encargante = DATOS_ENTIDADES_Entidades_1.Id_Entidad) ")
                sbSql.Append(" INNER JOIN DATOS_ENTIDADES_Entidades ON Encargantes_Representantes.Id_Representante = DATOS_ENTIDADES_Entidades.Id_Entidad) ")
                sbSql.Append(" LEFT JOIN  DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) ")
                sbSql.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")

                sbSql.Append(" WHERE ")
                sbSql.Append(" Encargantes_representantes.Id_Expediente = ")
                sbSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
                If iIdDocumento <> 0 Then
                    sbSql.Append(" AND Encargantes_representantes.Id_Documento = ")
                    sbSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
                End If
            End If

            ' ORDER BY follows the UNION, so it sorts the combined rows. Each encargante is
            ' followed by or mixed with its representantes, in no guaranteed order within the same
            ' id_encargante.
            sbSql.Append(" order by id_encargante ")
            'Creamos el comando
            dbCmd = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSql.ToString)

        Catch ex As Exception

            If Not dbCmd Is Nothing Then

                dbCmd.Dispose()
                dbCmd = Nothing

            End If

            ModGen.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New ModGen.Log.LogSavedException

        Finally

            sbSql = Nothing

        End Try

        Return dbCmd

    End Function

#End Region
#End Region

#End Region


End Module
