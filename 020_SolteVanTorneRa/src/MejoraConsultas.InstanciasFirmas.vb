' Builds, without running them, the SQL commands that read signature instances, files, addresses
' and expedientes from the DBCentral database when they qualify to be sent. Every function
' assembles its statement in a StringBuilder, gets an IDbCommand from
' Database.Item("DBCentral").NewCommand and returns it; the caller runs the command and disposes
' of it. Most statements follow the same chain of joins from a signed element through archivos,
' Estructura_Documental_archivos, Estructura_Documental and documentos, and keep only documents
' with enviocompleto = 1 whose expediente has Esperando_Importacion = 0. Failures are logged
' through LogServer.SaveErrorInLogFile and replaced by a LogSavedException. The functions share no
' state, so they can be called in any order.
Imports System.Text
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Sincronizacion.Funcionalidad
Imports System.Web.Services.Protocols
Imports System.Web.Services
Imports SolteVan.ComponentesDeServidor.Sincronizacion
Imports System.Xml.Serialization
Imports Generic.Web
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.Security
Imports System.Data
Imports Generic.ServiceComponents
Imports Generic.Xml.Serialization
Imports SolteVan.ComponentesDeServidor.Sincronizacion.Request
Imports SolteVan.ComponentesDeServidor.Seguridad


Partial Friend Module MejoraConsultas

    ''' <summary>
    ''' Returns the distinct positive Id_Elemento_Firmado values of instancias_nuevas_firmas rows
    ''' flagged with Id_Elemento_Firmado_Forzar_Envio = 1 whose file leads to a fully sent document
    ''' of an expediente that is not waiting for import. The flag is tested on each joined row, so
    ''' an element with several flagged rows is listed only once.
    ''' </summary>
    Public Function m_dbCmdSelectIdsElementosFirmadosEnvioForzadoNuevasFirmas() As IDbCommand
        Dim dbCmd As IDbCommand
        ' The capacity is only a starting size; the builder grows past 130 characters as the
        ' longer statement is appended.
        Dim sbSql As New StringBuilder(130)
        Try
            sbSql.Append("SELECT  distinct instancias_nuevas_firmas.Id_Elemento_Firmado ")
            sbSql.Append("FROM ")
            ' Each opening parenthesis is closed after one ON clause, so each INNER JOIN applies
            ' to the result of the one before it. Adding a join needs one more leading parenthesis
            ' and a closing one after its ON clause.
            sbSql.Append(" ((( (instancias_nuevas_firmas INNER JOIN archivos ON instancias_nuevas_firmas.id_elemento_firmado = archivos.id_elemento_firmado) ")
            sbSql.Append(" INNER JOIN Estructura_Documental_archivos ON archivos.id_archivo =Estructura_Documental_archivos.id_archivo) ")
            sbSql.Append(" INNER JOIN Estructura_Documental ON Estructura_Documental.id_estructura =Estructura_Documental_archivos.id_estructura) ")
            ' documentos is matched on both id_documento and id_expediente, so a structure entry
            ' only reaches the document that belongs to its own expediente.
            sbSql.Append(" INNER JOIN documentos ON Estructura_Documental.id_documento = documentos.id_documento AND Estructura_Documental.id_expediente = documentos.id_expediente ) ")
            ' Because these are inner joins, a signature whose file, structure entry, document or
            ' update row is missing is never returned.
            sbSql.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente  ")

            sbSql.Append("WHERE instancias_nuevas_firmas.id_elemento_firmado>0 and Id_Elemento_Firmado_Forzar_Envio=1 AND documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0")
            ' The command is only created here; it is not executed.
            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch oEx As Exception
            ' Disposes of any command already created before the failure, so it does not outlive
            ' the exception.
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            ' The original exception is recorded here, and the LogSavedException is created
            ' without it, so callers only learn that an error has already been logged.
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException ()
        Finally
            sbSql = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Reads the certificate, order and signature data of instancias_firmas rows that have a
    ''' negative element id, limited to fully sent documents of expedientes that are not waiting for
    ''' import.
    ''' </summary>
    Public Function m_dbCmdSelectinstanciasfirmas() As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As New StringBuilder(97)
        Try
            ' Only instancias_firmas columns are selected, so DISTINCT removes the repeats that
            ' appear when one file is linked to several structure entries or documents.
            sbSql.Append("SELECT  DISTINCT  instancias_firmas.Id_Elemento_Firmado,instancias_firmas.Id_Certificado,instancias_firmas.Id_Orden, ")
            sbSql.Append(" instancias_firmas.Firma as Firma,instancias_firmas.Ultima_Modificacion_Fecha,instancias_firmas.Ultima_Modificacion_Usuario ")
            sbSql.Append("FROM ")
            sbSql.Append(" ((( (instancias_firmas INNER JOIN archivos ON instancias_firmas.id_elemento_firmado = archivos.id_elemento_firmado) ")
            sbSql.Append(" INNER JOIN Estructura_Documental_archivos ON archivos.id_archivo =Estructura_Documental_archivos.id_archivo) ")
            sbSql.Append(" INNER JOIN Estructura_Documental ON Estructura_Documental.id_estructura =Estructura_Documental_archivos.id_estructura) ")
            sbSql.Append(" INNER JOIN documentos ON Estructura_Documental.id_documento = documentos.id_documento AND Estructura_Documental.id_expediente = documentos.id_expediente ) ")
            sbSql.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente  ")

            ' Negative ids get no forced-send test and no date test, so every negative-id row
            ' reachable through the joins is returned.
            sbSql.Append("WHERE (instancias_firmas.id_elemento_firmado<0 ) AND documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch oEx As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Uses the same negative-id selection as m_dbCmdSelectinstanciasfirmas, but over
    ''' instancias_nuevas_firmas. It also returns the forced-send flag, the in-file identity columns
    ''' and the file id.
    ''' </summary>
    Public Function m_dbCmdSelectInstanciasNuevasfirmas() As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As New StringBuilder(97)
        Try
            sbSql.Append("SELECT  DISTINCT instancias_nuevas_firmas.Id_Elemento_Firmado,instancias_nuevas_firmas.Id_entidad, instancias_nuevas_firmas.Fecha_firma,instancias_nuevas_firmas.Id_entidad_certificadora, ")
            ' Because Estructura_Documental_archivos.id_archivo is selected, DISTINCT keeps one
            ' row per signature and file. For example, element -5 linked to files 10 and 11 gives
            ' two rows.
            sbSql.Append(" instancias_nuevas_firmas.numero_serie,instancias_nuevas_firmas.Ultima_Modificacion_Fecha,instancias_nuevas_firmas.Ultima_Modificacion_Usuario,Id_Elemento_Firmado_Forzar_Envio, nif_en_archivo, nombre_en_archivo, nombreca_en_archivo, Estructura_Documental_archivos.id_archivo ")
            sbSql.Append("FROM ")
            sbSql.Append(" ((( (instancias_nuevas_firmas INNER JOIN archivos ON instancias_nuevas_firmas.id_elemento_firmado = archivos.id_elemento_firmado) ")
            sbSql.Append(" INNER JOIN Estructura_Documental_archivos ON archivos.id_archivo =Estructura_Documental_archivos.id_archivo) ")
            sbSql.Append(" INNER JOIN Estructura_Documental ON Estructura_Documental.id_estructura =Estructura_Documental_archivos.id_estructura) ")
            sbSql.Append(" INNER JOIN documentos ON Estructura_Documental.id_documento = documentos.id_documento AND Estructura_Documental.id_expediente = documentos.id_expediente ) ")
            sbSql.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente  ")


            sbSql.Append("WHERE (instancias_nuevas_firmas.id_elemento_firmado<0 ) AND documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch oEx As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns the positive-id rows of instancias_firmas for every element that has at least one
    ''' row flagged for forced send, with the same document and import filters as the other queries.
    ''' </summary>
    Public Function m_dbCmdSelectinstanciasfirmasEnvioForzado() As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As New StringBuilder(97)
        Try
            sbSql.Append("SELECT  DISTINCT instancias_firmas.Id_Elemento_Firmado,instancias_firmas.Id_Certificado,instancias_firmas.Id_Orden, ")
            sbSql.Append(" instancias_firmas.Firma as Firma,instancias_firmas.Ultima_Modificacion_Fecha,instancias_firmas.Ultima_Modificacion_Usuario,Id_Elemento_Firmado_Forzar_Envio ")
            sbSql.Append("FROM ")
            sbSql.Append(" ((( (instancias_firmas INNER JOIN archivos ON instancias_firmas.id_elemento_firmado = archivos.id_elemento_firmado) ")
            sbSql.Append(" INNER JOIN Estructura_Documental_archivos ON archivos.id_archivo =Estructura_Documental_archivos.id_archivo) ")
            sbSql.Append(" INNER JOIN Estructura_Documental ON Estructura_Documental.id_estructura =Estructura_Documental_archivos.id_estructura) ")
            sbSql.Append(" INNER JOIN documentos ON Estructura_Documental.id_documento = documentos.id_documento AND Estructura_Documental.id_expediente = documentos.id_expediente ) ")
            sbSql.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente  ")

            sbSql.Append("WHERE (instancias_firmas.id_elemento_firmado>0) AND documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0")


            ' The IN subquery tests the flag per element, not per row: if element 7 has two rows
            ' and only one is flagged, both rows are returned. The subquery itself is not limited
            ' by the document or import filters.
            sbSql.Append(" AND instancias_firmas.Id_Elemento_Firmado in ")
            sbSql.Append(" ( ")
            sbSql.Append(" select instancias_firmas.id_elemento_firmado FROM instancias_firmas WHERE id_elemento_firmado_forzar_envio=1 ")
            sbSql.Append(" ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch oEx As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Reads complete archivos rows with a positive id and envio_forzado = 1 whose structure
    ''' entries lead to a fully sent document.
    ''' </summary>
    Public Function m_dbCmdSelectArchivosEnvioForzado() As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As New StringBuilder(97)
        Try

            ' DISTINCT over archivos.* removes the repeats that appear when one file sits in
            ' several structure entries or documents.
            sbSql.Append("SELECT  DISTINCT archivos.* ")

            sbSql.Append("FROM ")
            sbSql.Append(" (( (archivos INNER JOIN Estructura_Documental_archivos ON archivos.id_archivo = Estructura_Documental_archivos.id_archivo) ")
            sbSql.Append(" INNER JOIN Estructura_Documental ON Estructura_Documental.id_estructura =Estructura_Documental_archivos.id_estructura) ")
            ' Unlike the signature queries, this one has no join to Actualizaciones_Expedientes,
            ' so files are returned even while their expediente is waiting for import.
            sbSql.Append(" INNER JOIN documentos ON Estructura_Documental.id_documento = documentos.id_documento AND Estructura_Documental.id_expediente = documentos.id_expediente ) ")

            sbSql.Append("WHERE archivos.id_archivo>0 AND documentos.enviocompleto = 1 and envio_forzado=1")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch oEx As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Forced-send query for instancias_nuevas_firmas, matching
    ''' m_dbCmdSelectinstanciasfirmasEnvioForzado. It returns the same columns as
    ''' m_dbCmdSelectInstanciasNuevasfirmas, except the file id.
    ''' </summary>
    Public Function m_dbCmdSelectinstanciasnuevasfirmasEnvioForzado() As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As New StringBuilder(97)
        Try
            sbSql.Append("SELECT  DISTINCT instancias_nuevas_firmas.Id_Elemento_Firmado,instancias_nuevas_firmas.Id_entidad, instancias_nuevas_firmas.Fecha_firma,instancias_nuevas_firmas.Id_entidad_certificadora, ")
            sbSql.Append(" instancias_nuevas_firmas.numero_serie,instancias_nuevas_firmas.Ultima_Modificacion_Fecha,instancias_nuevas_firmas.Ultima_Modificacion_Usuario,Id_Elemento_Firmado_Forzar_Envio, nif_en_archivo, nombre_en_archivo, nombreca_en_archivo ")
            sbSql.Append("FROM ")
            sbSql.Append(" ((( (instancias_nuevas_firmas INNER JOIN archivos ON instancias_nuevas_firmas.id_elemento_firmado = archivos.id_elemento_firmado) ")
            sbSql.Append(" INNER JOIN Estructura_Documental_archivos ON archivos.id_archivo =Estructura_Documental_archivos.id_archivo) ")
            sbSql.Append(" INNER JOIN Estructura_Documental ON Estructura_Documental.id_estructura =Estructura_Documental_archivos.id_estructura) ")
            sbSql.Append(" INNER JOIN documentos ON Estructura_Documental.id_documento = documentos.id_documento AND Estructura_Documental.id_expediente = documentos.id_expediente ) ")
            sbSql.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente  ")

            sbSql.Append("WHERE (instancias_nuevas_firmas.id_elemento_firmado>0) AND documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0")

            ' One flagged row is enough to return every row of the same positive element id. Since
            ' the file id is not selected, a signature linked to several files collapses into one
            ' row.
            sbSql.Append(" AND instancias_nuevas_firmas.Id_Elemento_Firmado in ")
            sbSql.Append(" ( ")
            sbSql.Append(" select instancias_nuevas_firmas.id_elemento_firmado FROM instancias_nuevas_firmas WHERE id_elemento_firmado_forzar_envio=1 ")
            sbSql.Append(" ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch oEx As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try

        Return dbCmd
    End Function


    ''' <summary>
    ''' Returns positive-id new signatures changed since the expediente's last update, leaving out
    ''' every element that has any forced-send row. It complements
    ''' m_dbCmdSelectinstanciasnuevasfirmasEnvioForzado: the two queries split positive element ids
    ''' by whether any of their rows carries the flag.
    ''' </summary>
    Public Function m_dbCmdSelectinstanciasnuevasfirmasDeElementoFirmadoPositivo() As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As New StringBuilder(97)
        Try
            sbSql.Append("SELECT  DISTINCT instancias_nuevas_firmas.Id_Elemento_Firmado,instancias_nuevas_firmas.Id_entidad, instancias_nuevas_firmas.Fecha_firma,instancias_nuevas_firmas.Id_entidad_certificadora, ")
            sbSql.Append(" instancias_nuevas_firmas.numero_serie,instancias_nuevas_firmas.Ultima_Modificacion_Fecha,instancias_nuevas_firmas.Ultima_Modificacion_Usuario,Id_Elemento_Firmado_Forzar_Envio, nif_en_archivo, nombre_en_archivo, nombreca_en_archivo, Estructura_Documental_archivos.id_archivo  ")
            sbSql.Append("FROM ")
            sbSql.Append(" ((( (instancias_nuevas_firmas INNER JOIN archivos ON instancias_nuevas_firmas.id_elemento_firmado = archivos.id_elemento_firmado) ")
            sbSql.Append(" INNER JOIN Estructura_Documental_archivos ON archivos.id_archivo =Estructura_Documental_archivos.id_archivo) ")
            sbSql.Append(" INNER JOIN Estructura_Documental ON Estructura_Documental.id_estructura =Estructura_Documental_archivos.id_estructura) ")
            sbSql.Append(" INNER JOIN documentos ON Estructura_Documental.id_documento = documentos.id_documento AND Estructura_Documental.id_expediente = documentos.id_expediente ) ")
            sbSql.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente  ")

            sbSql.Append("WHERE (instancias_nuevas_firmas.id_elemento_firmado>0) AND documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0")

            ' The explicit IS NULL test is needed because a comparison with null is never true;
            ' without it, expedientes with no recorded update would return nothing. A row modified
            ' one minute after the last update passes; a row modified at exactly that moment does
            ' not.
            sbSql.Append(" AND (instancias_nuevas_firmas.Ultima_modificacion_fecha > fecha_ultima_actualizacion OR fecha_ultima_actualizacion is null)")

            ' NOT IN excludes a whole element: if element 7 has one flagged row and one unflagged
            ' row, neither is returned here.
            sbSql.Append(" AND instancias_nuevas_firmas.Id_Elemento_Firmado not in ")
            sbSql.Append(" ( ")
            sbSql.Append(" select instancias_nuevas_firmas.id_elemento_firmado FROM instancias_nuevas_firmas WHERE id_elemento_firmado_forzar_envio=1 ")
            sbSql.Append(" ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch oEx As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns every column of instancias_nuevas_firmas for negative element ids, with the usual
    ''' document and import filters. There is no DISTINCT, so a signature that reaches several
    ''' files, structure entries or documents comes back once for each path.
    ''' </summary>
    Public Function m_dbCmdSelectNuevasinstanciasfirmas() As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As New StringBuilder(97)
        Try
            sbSql.Append("SELECT  instancias_nuevas_firmas.* ")
            sbSql.Append("FROM ")
            sbSql.Append(" ((( (instancias_nuevas_firmas INNER JOIN archivos ON instancias_nuevas_firmas.id_elemento_firmado = archivos.id_elemento_firmado) ")
            sbSql.Append(" INNER JOIN Estructura_Documental_archivos ON archivos.id_archivo =Estructura_Documental_archivos.id_archivo) ")
            sbSql.Append(" INNER JOIN Estructura_Documental ON Estructura_Documental.id_estructura =Estructura_Documental_archivos.id_estructura) ")
            sbSql.Append(" INNER JOIN documentos ON Estructura_Documental.id_documento = documentos.id_documento AND Estructura_Documental.id_expediente = documentos.id_expediente ) ")
            sbSql.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente  ")

            sbSql.Append("WHERE (instancias_nuevas_firmas.id_elemento_firmado<0 ) AND documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch oEx As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Returns Datos_Objetos_Domicilios rows whose id_Objeto_Con_Domicilio equals the id of an
    ''' expediente that has collegiate documents, filtered by a condition from the caller. A null
    ''' sWhere fails on Length, which is logged and rethrown as LogSavedException.
    ''' </summary>
    Public Function m_dbCmdSelectDomiciliosPorExpedientes(ByVal sTableName As String, ByVal sColumnName As String, ByVal sWhere As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As New StringBuilder()

        Try
            sbSql.Append("SELECT distinct ")
            ' The selected table is fixed here; sTableName is used only in the date test below, so
            ' it must name a joined table that has both ultima_modificacion_fecha and
            ' id_objeto_con_domicilio.
            sbSql.Append("Datos_Objetos_Domicilios")
            sbSql.Append(".* ")
            sbSql.Append("FROM ((documentos INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente) ")
            ' documentos_colegiados is aliased as dc, so a caller's sWhere has to refer to it as
            ' dc.
            sbSql.Append("INNER JOIN documentos_colegiados dc ON documentos.id_expediente = dc.id_expediente and documentos.id_documento = dc.id_documento)   ")
            sbSql.Append(" INNER JOIN ")
            sbSql.Append("Datos_Objetos_Domicilios")
            sbSql.Append(" ON dc.id_expediente ")
            sbSql.Append("= ")
            sbSql.Append("Datos_Objetos_Domicilios.id_Objeto_Con_Domicilio ")
            ' An empty condition produces WHERE 1 = 0: the command still runs and returns the
            ' column layout with no rows, instead of every address.
            If sWhere.Length > 0 Then
                ' sWhere is inserted verbatim, so it must be valid SQL over the joined tables. The
                ' parentheses stop an OR inside it from escaping the fixed filters: "a=1 OR b=2"
                ' becomes "(a=1 OR b=2) AND ...".
                sbSql.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                ' A row passes if it was modified after the expediente's last update, if that date
                ' is null, or if its owning object id is negative. Negative-id links are therefore
                ' returned whatever their dates.
                sbSql.Append(" AND ( " & sTableName & ".ultima_modificacion_fecha > Actualizaciones_Expedientes.fecha_ultima_actualizacion  OR Actualizaciones_Expedientes.fecha_ultima_actualizacion is null or " & sTableName & ".id_objeto_con_domicilio<0 )")
            Else
                sbSql.Append(" WHERE 1 = 0")
            End If
            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If (Not dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try
        Return dbCmd
    End Function


    ''' <summary>
    ''' Returns the Datos_Domicilios rows referenced by those address links, with the same sWhere,
    ''' empty-condition and date rules as m_dbCmdSelectDomiciliosPorExpedientes. Here the
    ''' negative-id test uses id_domicilio.
    ''' </summary>
    Public Function m_dbCmdSelectDatosDomiciliosPorExpedientes(ByVal sTableName As String, ByVal sColumnName As String, ByVal sWhere As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As New StringBuilder()

        Try
            sbSql.Append(" SELECT DISTINCT Datos_Domicilios.* ")
            ' The inner joins build the expediente chain first and then attach Datos_Domicilios
            ' through the link table's Id_Domicilio. DISTINCT collapses an address shared by
            ' several links or expedientes.
            sbSql.Append(" FROM DATOS_Domicilios INNER JOIN ((documentos INNER JOIN Actualizaciones_Expedientes ON documentos.Id_Expediente = Actualizaciones_Expedientes.Id_Expediente) ")
            sbSql.Append(" INNER JOIN (documentos_colegiados AS dc INNER JOIN Datos_Objetos_Domicilios ON dc.Id_Expediente = Datos_Objetos_Domicilios.id_Objeto_Con_Domicilio) ")
            sbSql.Append(" ON (documentos.Id_Documento = dc.Id_Documento) AND (documentos.Id_Expediente = dc.Id_Expediente)) ")
            sbSql.Append(" ON DATOS_Domicilios.Id_Domicilio = Datos_Objetos_Domicilios.Id_Domicilio ")
            If sWhere.Length > 0 Then
                sbSql.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                ' The table named by sTableName must be one of the joined tables and must have
                ' both ultima_modificacion_fecha and id_domicilio, or the statement fails when it
                ' is executed.
                sbSql.Append(" AND ( " & sTableName & ".ultima_modificacion_fecha > Actualizaciones_Expedientes.fecha_ultima_actualizacion  OR Actualizaciones_Expedientes.fecha_ultima_actualizacion is null or " & sTableName & ".id_domicilio<0 ) ")
            Else
                sbSql.Append(" WHERE 1 = 0")
            End If
            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If (Not dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Same selection as m_dbCmdSelectDatosDomiciliosPorExpedientes, but it returns
    ''' Datos_Domicilios_Georeferencias rows matched to the address links by Id_Domicilio.
    ''' </summary>
    Public Function m_dbCmdSelectDatosDomiciliosGeoreferenciasPorExpedientes(ByVal sTableName As String, ByVal sColumnName As String, ByVal sWhere As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As New StringBuilder()
        Try
            sbSql.Append(" SELECT DISTINCT Datos_Domicilios_Georeferencias.* ")
            sbSql.Append(" FROM DATOS_Domicilios_Georeferencias INNER JOIN ((documentos INNER JOIN Actualizaciones_Expedientes ON documentos.Id_Expediente = Actualizaciones_Expedientes.Id_Expediente) ")
            sbSql.Append(" INNER JOIN (documentos_colegiados AS dc INNER JOIN Datos_Objetos_Domicilios ON dc.Id_Expediente = Datos_Objetos_Domicilios.id_Objeto_Con_Domicilio) ")
            sbSql.Append(" ON (documentos.Id_Documento = dc.Id_Documento) AND (documentos.Id_Expediente = dc.Id_Expediente)) ")
            ' The inner join drops georeference rows that have no matching address link.
            sbSql.Append(" ON DATOS_Domicilios_Georeferencias.Id_Domicilio = Datos_Objetos_Domicilios.Id_Domicilio ")
            ' Same guard as the two address queries above: no condition means no rows.
            If sWhere.Length > 0 Then
                sbSql.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                sbSql.Append(" AND ( " & sTableName & ".ultima_modificacion_fecha > Actualizaciones_Expedientes.fecha_ultima_actualizacion  OR Actualizaciones_Expedientes.fecha_ultima_actualizacion is null or " & sTableName & ".id_domicilio<0 ) ")
            Else
                sbSql.Append(" WHERE 1 = 0")
            End If
            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If (Not dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns chosen expedientes columns for expedientes that have at least one collegiate
    ''' document, under the caller's condition and the usual send and import filters. DISTINCT
    ''' removes the extra row each additional collegiate document would add.
    ''' </summary>
    Public Function m_dbCmdSelectExpedientesConDocumentosColegiados(ByVal sWhere As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As New StringBuilder()
        Try
            sbSql.Append("SELECT DISTINCT ")
            sbSql.Append("expedientes.Id_Expediente, ")
            sbSql.Append("expedientes.Expediente_Codigo, ")
            sbSql.Append("expedientes.Expediente_Codigo_Estudio, ")
            sbSql.Append("expedientes.Id_Clase_Encargo, ")
            sbSql.Append("expedientes.Id_Trabajo, ")
            sbSql.Append("expedientes.Id_Estatus, ")
            sbSql.Append("expedientes.Fecha_Entrada, ")
            sbSql.Append("expedientes.Fecha_Cierre, ")
            sbSql.Append("expedientes.CondConvenidas, ")
            sbSql.Append("expedientes.Titulo, ")
            sbSql.Append("expedientes.Id_Tipo_Encargante, ")
            sbSql.Append("expedientes.Id_Objeto_Unico_Avisable, ")
            sbSql.Append("expedientes.Id_Delegacion_Almacen, ")
            sbSql.Append("expedientes.Antecedente, ")
            sbSql.Append("expedientes.Ultima_Modificacion_Fecha, ")
            sbSql.Append("expedientes.Ultima_Modificacion_Usuario ")
            sbSql.Append("FROM  ((expedientes ")
            sbSql.Append("INNER JOIN Documentos_Colegiados as dc ON expedientes.Id_Expediente = dc.Id_Expediente) ")
            sbSql.Append("INNER JOIN Documentos ON Documentos.id_expediente = dc.id_expediente AND Documentos.id_documento = dc.id_Documento) ")
            ' Actualizaciones_Expedientes is joined on expedientes rather than documentos. Both
            ' carry the same id_expediente through dc, so the rows are the same either way.
            sbSql.Append("INNER JOIN Actualizaciones_Expedientes ON Expedientes.id_expediente = Actualizaciones_Expedientes.id_expediente  ")

            If sWhere.Length > 0 Then
                sbSql.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                ' The date test is fixed on expedientes, so no table name is needed. An expediente
                ' passes if it changed after its last update, was never updated, or has a negative
                ' id; for example, id -3 is returned even if unchanged.
                sbSql.Append(" AND ( expedientes.ultima_modificacion_fecha > Actualizaciones_Expedientes.fecha_ultima_actualizacion  OR Actualizaciones_Expedientes.fecha_ultima_actualizacion is null  OR expedientes.id_expediente<0)")

            Else
                ' An empty condition returns no expedientes instead of all of them.
                sbSql.Append(" WHERE 1 = 0 ")
            End If
            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If (Not dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try
        Return dbCmd
    End Function


End Module
