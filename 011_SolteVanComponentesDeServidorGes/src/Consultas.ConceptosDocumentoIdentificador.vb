' Builds IDbCommand objects against the database registered as "DBCentral" for deleting, inserting
' and reading economic concepts, their visado links to expedientes and documents, their minutas
' and their concept types. Each function assembles SQL text in a StringBuilder, embeds every
' argument through that database's QueryLiteral formatter, and passes the text to NewCommand. None
' of them executes the command, so the caller owns each returned command and must run and dispose
' it. On any failure the exception is written with LogServer.SaveErrorInLogFile and a
' LogSavedException is thrown in its place. dbCmdSelectConceptoEconomicosDocumentoIdentificador
' picks a SQL Server or an OleDB form of the same per-document query according to the current
' provider.
Imports System.Text
Imports Generic.Databases

Imports SolteVan.Constantes
Imports SolteVan.CodigosError
Imports System.Runtime.InteropServices


Imports Generic.ServiceComponents
Imports SolteVan
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Module Consultas
    ''' <summary>
    ''' Returns an unexecuted DELETE of the conceptos_Economicos row with the given id_concepto.
    ''' With no As clause the function's result is typed Object, so callers get the command without
    ''' static typing. The rows in conceptos_Economicos_Visado and minutas that carry the same
    ''' id_concepto are only removed by the two builders that follow.
    ''' </summary>
    Public Function dbCmdDeleteConceptoEconomico(ByVal iIdConcepto As Integer)
        ' Stays Nothing until NewCommand returns, so on the error path there is normally nothing
        ' to dispose.
        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder

        Try
            ' 148 is only the starting capacity; the builder grows if the SQL turns out longer.
            sb = New StringBuilder(148)

            'Montamos el DELETE
            sb.Append(" delete conceptos_Economicos from conceptos_Economicos ")

            'Montamos la WHERE
            sb.Append(" WHERE id_concepto = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConcepto))

            'Asignamos la sentencia como el comando
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            'liberamos recursos utilizados
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            'Enviamos la excepcion tratada
            LogServer.SaveErrorInLogFile(exc)
            ' The original exception has already gone to the log file; the caller receives only
            ' this new LogSavedException, with nothing attached to it here.
            Throw New LogSavedException()
        Finally
            'liberamos recursos utilizados
            If Not sb Is Nothing Then sb = Nothing
        End Try

        ' Reached only when NewCommand succeeded; the caller must execute and dispose the command.
        Return dbCmd
    End Function
    ''' <summary>
    ''' Deletes every conceptos_Economicos_Visado row of the concept, whatever expediente or
    ''' document it links to. For example, a concept linked to two documents loses both links. The
    ''' concept row itself is left alone.
    ''' </summary>
    Public Function dbCmdDeleteConceptoEconomicoDocumento(ByVal iIdConcepto As Integer)
        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder

        Try
            sb = New StringBuilder(128)

            'Montamos el DELETE
            sb.Append(" delete conceptos_Economicos_Visado from conceptos_Economicos_Visado ")

            'Montamos la WHERE
            sb.Append(" WHERE id_concepto = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConcepto))

            'Asignamos la sentencia como el comando
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            'liberamos recursos utilizados
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            'Enviamos la excepcion tratada
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            'liberamos recursos utilizados
            If Not sb Is Nothing Then sb = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' The parameter is a concept id, not a minuta id: every minuta whose id_concepto matches is
    ''' deleted, so a concept with three minutas loses all three.
    ''' </summary>
    Public Function dbCmdDeleteMinuta(ByVal iIdConcepto As Integer)
        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder

        Try
            sb = New StringBuilder(148)

            'Montamos el DELETE
            sb.Append(" delete minutas from minutas ")

            'Montamos la WHERE
            sb.Append(" WHERE id_concepto = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConcepto))

            'Asignamos la sentencia como el comando
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            'liberamos recursos utilizados
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            'Enviamos la excepcion tratada
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            'liberamos recursos utilizados
            If Not sb Is Nothing Then sb = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Removes the visado links of one document, but only for concepts whose type is marked
    ''' automatic. The conceptos_economicos rows stay, so this DELETE can be paired with an insert
    ''' of fresh automatic concepts for the same document. It uses the T-SQL DELETE ... FROM form
    ''' with comma-joined tables.
    ''' </summary>
    Public Function dbCmdDeleteConceptosEconomicosProvisionalesVisadoAutomaticos( _
           ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder


        Try
            'creamos el comando 
            sb = New StringBuilder(222)

            'Montamos el DELETE
            sb.Append("DELETE conceptos_economicos_visado ")
            ' The concept table and the type table are joined in only to reach the automatico
            ' flag. The rows deleted come from conceptos_economicos_visado alone.
            sb.Append("FROM conceptos_economicos c , conceptos_economicos_visado v , tipos_conceptos_economicos t ")

            'Montamos la WHERE
            sb.Append(" WHERE c.id_tipo_concepto = t.id_tipo_concepto AND v.id_concepto = c.id_concepto ")
            ' Concepts whose type has automatico other than 1 keep their links to the document.
            sb.Append(" AND t.automatico = 1 ")
            ' Both keys are needed. The same document id is matched only inside the given
            ' expediente.
            sb.Append(" AND v.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" AND v.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            'Asignamos la sentencia como el comando
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            'liberamos recursos utilizados
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            'Enviamos la excepcion tratada
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            'liberamos recursos utilizados
            If Not sb Is Nothing Then sb = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Builds an INSERT of one minuta. The caller supplies id_minuta, because the statement sets it
    ''' explicitly. The last-modification columns are filled from the process clock and sUsuario.
    ''' </summary>
    Public Function dbCmdInsertMinuta(ByVal iIdMinuta As Integer, ByVal iIdConcepto As Integer, _
            ByVal sMinutaNum As String, ByVal sConcepto As String, ByVal dtFecha As DateTime, _
            ByVal sStatus As String, ByVal iIdIrpf As Integer, ByVal sUsuario As String) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder


        Try
            'creamos el comando 
            sb = New StringBuilder(606)
            'montamos el insert
            sb.Append("INSERT INTO minutas ( id_minuta , id_concepto , minuta_num , concepto ")
            ' The column list and the VALUES list below must stay in the same order: nine columns,
            ' nine literals.
            sb.Append(", fecha , status , id_irpf,ultima_modificacion_fecha , ultima_modificacion_usuario) ")
            'montamos los values
            sb.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdMinuta))
            sb.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConcepto))
            sb.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sMinutaNum))
            sb.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sConcepto))
            sb.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            sb.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sStatus))
            ' id_irpf is converted to text and quoted as a string literal, unlike the other
            ' numeric ids, which go through FromNumber.
            sb.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(CStr(iIdIrpf)))
            ' Now is read when the command is built, not when it is executed. A command kept for a
            ' while records the earlier time.
            sb.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sb.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

            'Asignamos la sentencia como el comando
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            'liberamos recursos utilizados
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            'Enviamos la excepcion tratada
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            'liberamos recursos utilizados
            If Not sb Is Nothing Then sb = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Lists the concept types for one identificador, year and delegation. Unlike the public
    ''' overload, it returns ID_TIPO_CONCEPTO as the first column, so readers of this result see the
    ''' columns shifted by one.
    ''' </summary>
    Friend Function dbCmdSelectTiposConceptosEconomicos(ByVal iIdIdentificador As Integer, _
                        ByVal iAno As Integer, ByVal iIdDelegacionEconomica As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder

        Try
            'creamos el comando 
            sb = New StringBuilder(442)
            'montamos el select
            sb.Append(" SELECT ID_TIPO_CONCEPTO,DESCRIPCION,SIGNO,PORCENTAJE,PORCENTAJEIVA,PORCENTAJEIRPF,FECHA_INICIAL,FECHA_FINAL,AUTOMATICO,EDITABLE  ")
            sb.Append(" FROM TIPOS_CONCEPTOS_ECONOMICOS ")
            sb.Append(" WHERE ")
            sb.Append(" IDENTIFICADOR= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdentificador))
            sb.Append(" AND ANO=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iAno))
            sb.Append(" AND ID_DELEGACION=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacionEconomica))
            ' Keeps only types with no end date. A type whose FECHA_FINAL has been set drops out
            ' of this list even if that date is still in the future.
            sb.Append(" AND FECHA_FINAL IS NULL ")
            'Asignamos la select como el comando
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            'liberamos recursos utilizados
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            'Enviamos la excepcion tratada
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            'liberamos recursos utilizados
            If Not sb Is Nothing Then sb = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Reads one concept type by its id. There is no FECHA_FINAL filter, so ended types are still
    ''' found. DESCRIPCION is the first column because the caller already knows the id.
    ''' </summary>
    Public Function dbCmdSelectTiposConceptosEconomicos(ByVal idTipoConcepto As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder

        Try
            'creamos el comando 
            sb = New StringBuilder(274)
            'montamos el select
            sb.Append(" SELECT DESCRIPCION,SIGNO,PORCENTAJE,PORCENTAJEIVA,PORCENTAJEIRPF,FECHA_INICIAL,FECHA_FINAL,AUTOMATICO,EDITABLE  ")
            sb.Append("FROM tipos_conceptos_economicos ")
            sb.Append("WHERE id_tipo_concepto = " & Database.Item("DBCentral").QueryLiteral.FromNumber(idTipoConcepto))
            'Asignamos la select como el comando
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            'liberamos recursos utilizados
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            'Enviamos la excepcion tratada
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            'liberamos recursos utilizados
            If Not sb Is Nothing Then sb = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Finds the delegation stored on the document that a concept's visado link points to.
    ''' Expediente and documento are both matched, because a document id alone is not the full key.
    ''' A concept linked to several documents yields one row per link.
    ''' </summary>
    Public Function dbCmdSelectDelegacionEconomicaConceptoVisado(ByVal iIdConcepto As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder

        Try
            'creamos el comando 
            sb = New StringBuilder(222)
            'montamos el select
            sb.Append("SELECT id_Delegacion_Economica ")
            sb.Append(" FROM conceptos_Economicos_visado c, documentos d ")
            sb.Append(" WHERE id_concepto = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConcepto) & " ")
            sb.Append(" AND c.id_Expediente=d.id_Expediente ")
            sb.Append(" AND c.id_documento=d.id_documento ")

            'Asignamos la select como el comando
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            'liberamos recursos utilizados
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            'Enviamos la excepcion tratada
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            'liberamos recursos utilizados
            If Not sb Is Nothing Then sb = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Chooses the SQL dialect for the per-document concept query. Both variants take the same
    ''' arguments in the same order and filter on the same four values, so callers do not depend on
    ''' the provider.
    ''' </summary>
    Friend Function dbCmdSelectConceptoEconomicosDocumentoIdentificador(ByVal iIdExpediente As Integer, _
                ByVal iIdDocumento As Integer, ByVal iIdentificador As Integer, ByVal sStatus As String) As IDbCommand

        Dim dbCmd As IDbCommand

        Try
            ' Only SqlServer gets the T-SQL variant. Every other provider falls to the OleDB text,
            ' which is written in Access SQL.
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                dbCmd = dbCmdSelectConceptoEconomicosDocumentoIdentificadorSqlServer(iIdExpediente, iIdDocumento, iIdentificador, sStatus)
            Else
                dbCmd = dbCmdSelectConceptoEconomicosDocumentoIdentificadorOleDB(iIdExpediente, iIdDocumento, iIdentificador, sStatus)
            End If


        Catch exc As Exception
            'Enviamos la excepcion tratada
            LogServer.SaveErrorInLogFile(exc)
            ' A LogSavedException already thrown by either variant is also caught here, logged
            ' again and replaced with a new one.
            Throw New LogSavedException()
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Access SQL form of the per-document query. Each join is wrapped in its own parentheses, as
    ''' Access requires when a query has several joins. Person and organisation data are
    ''' left-joined, so a concept is kept whether its entity has a person row, an organisation row
    ''' or neither.
    ''' </summary>
    Public Function dbCmdSelectConceptoEconomicosDocumentoIdentificadorOleDB(ByVal iIdExpediente As Integer, _
            ByVal iIdDocumento As Integer, ByVal iIdentificador As Integer, ByVal sEstatus As String) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder
        Try
            'creamos el comando 
            sb = New StringBuilder(2568)

            'montamos el select
            sb.Append("SELECT conceptos_economicos.id_concepto , conceptos_economicos.id_entidad_emisora ")
            ' Emite: in Access, + yields Null if any operand is Null. When the emitter has no
            ' person row, the joined surname and name are Null, isnull is true, and the
            ' organisation name is used. For example, an entity found only in
            ' datos_entidades_organismos gets its nombre as Emite.
            sb.Append(", conceptos_economicos.id_entidad_destino , iif ( isnull ( [DATOS_ENTIDADES_PERSONAS].[APELLIDO1]+' ")
            sb.Append("'+[DATOS_ENTIDADES_PERSONAS].[APELLIDO2]+' , '+[DATOS_ENTIDADES_PERSONAS].[NOMBRE] ")
            sb.Append(") , [datos_entidades_organismos].[nombre] , [DATOS_ENTIDADES_PERSONAS].[APELLIDO1]+' ")
            sb.Append("'+[DATOS_ENTIDADES_PERSONAS].[APELLIDO2]+' , '+[DATOS_ENTIDADES_PERSONAS].[NOMBRE] ")
            ' Recibe repeats the same Null fallback for the destination entity, using the _1
            ' aliases of the person and organisation tables.
            sb.Append(") AS emite , iif ( isnull ( [DATOS_ENTIDADES_PERSONAS_1].[APELLIDO1]+' ")
            sb.Append("'+[DATOS_ENTIDADES_PERSONAS_1].[APELLIDO2]+' , '+[DATOS_ENTIDADES_PERSONAS_1].[NOMBRE] ")
            sb.Append(") , [datos_entidades_organismos_1].[nombre] , [DATOS_ENTIDADES_PERSONAS_1].[APELLIDO1]+' ")
            sb.Append("'+[DATOS_ENTIDADES_PERSONAS_1].[APELLIDO2]+' , '+[DATOS_ENTIDADES_PERSONAS_1].[NOMBRE] ")
            sb.Append(") AS recibe , conceptos_economicos.importe , conceptos_economicos.importe_irpf ")
            sb.Append("AS irpf , conceptos_economicos.iva , conceptos_economicos.fecha , conceptos_economicos.id_delegacion ")
            sb.Append(", tipos_conceptos_economicos.id_tipo_concepto , tipos_conceptos_economicos.identificador ")
            ' Seven opening parentheses, one closed after each of the first seven joins. Adding or
            ' removing a join means adjusting this count.
            sb.Append("FROM ( ( ( ( ( ( ( conceptos_economicos ")
            sb.Append("INNER JOIN conceptos_economicos_visado ON conceptos_economicos.id_concepto ")
            sb.Append("= conceptos_economicos_visado.id_concepto ) ")
            sb.Append("INNER JOIN tipos_conceptos_economicos ON conceptos_economicos.id_tipo_concepto ")
            sb.Append("= tipos_conceptos_economicos.id_tipo_concepto ) ")
            ' The emitter and destination entities are inner-joined, so a concept whose entity is
            ' missing from datos_entidades_entidades is left out of the result.
            sb.Append("INNER JOIN datos_entidades_entidades ON conceptos_economicos.id_entidad_emisora ")
            sb.Append("= datos_entidades_entidades.id_entidad ) ")
            sb.Append("INNER JOIN datos_entidades_entidades AS datos_entidades_entidades_1 ON ")
            sb.Append("CONCEPTOS_ECONOMICOS.ID_ENTIDAD_DESTINO = datos_entidades_entidades_1.id_entidad ")
            sb.Append(") ")
            sb.Append("LEFT JOIN datos_entidades_organismos AS datos_entidades_organismos_1 ON ")
            sb.Append("DATOS_ENTIDADES_ENTIDADES_1.ID_ENTIDAD = datos_entidades_organismos_1.id_entidad ")
            sb.Append(") ")
            sb.Append("LEFT JOIN datos_entidades_personas AS datos_entidades_personas_1 ON datos_entidades_entidades_1.id_entidad ")
            sb.Append("= datos_entidades_personas_1.id_entidad ) ")
            sb.Append("LEFT JOIN datos_entidades_organismos ON datos_entidades_entidades.id_entidad ")
            sb.Append("= datos_entidades_organismos.id_entidad ) ")
            sb.Append("LEFT JOIN datos_entidades_personas ON datos_entidades_entidades.id_entidad ")
            sb.Append("= datos_entidades_personas.id_entidad ")

            'montamos las condiciones
            sb.Append("WHERE ( ( ( tipos_conceptos_economicos.identificador ) = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdentificador))
            sb.Append(" ")
            sb.Append(") AND ( ( conceptos_economicos_visado.id_expediente ) = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" ")
            sb.Append(") AND ( ( conceptos_economicos.estatus_concepto ) = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromString(sEstatus))
            sb.Append(" ) AND ")
            sb.Append("( ( conceptos_economicos_visado.id_documento ) = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sb.Append(" ) ) ")

            sb.Append("")
            'Asignamos la select como el comando
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            'liberamos recursos utilizados
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            'Enviamos la excepcion tratada
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            'liberamos recursos utilizados
            If Not sb Is Nothing Then sb = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Reads the concepts of one type identificador that are due for automatic liquidation in a
    ''' date range for one delegation. Only concepts in status A or P are included, and only
    ''' documents whose canal is not 4. Rows are sorted by destination entity, so all concepts of
    ''' one entity arrive one after another.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosIdentificadorEntreFechasLiquidacionAutomatica( _
        ByVal dtFechaInicial As DateTime, _
        ByVal dtFechaFinal As DateTime, _
        ByVal iIdentificador As Integer, _
        ByVal iIdDelegacion As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder

        Try
            'creamos el comando 
            sb = New StringBuilder(222)
            'montamos el select
            sb.Append(" SELECT ")
            ' DISTINCT folds identical rows that the colegiado joins would otherwise repeat for
            ' one concept.
            sb.Append("  distinct C.Id_Concepto, Id_Entidad_Emisora,Id_Entidad_Destino,  ")
            sb.Append(" Importe,importe_Irpf as Irpf, Iva, T.Id_Tipo_Concepto,Fecha ,t.identificador,c.id_delegacion,v.id_expediente,v.id_documento")
            ' Nested join: the ON clause that ends the Tipos_Conceptos_Economicos line binds the
            ' visado/concept/type group to the colegiado tables. A concept is kept only when its
            ' destination entity is the colegiado attached to that same document.
            sb.Append(" FROM ARQ_Colegiados INNER JOIN ")
            sb.Append("  Documentos_Colegiados d ON ARQ_Colegiados.Id_Colegiado = d.Id_Colegiado INNER JOIN ")
            sb.Append(" Conceptos_Economicos_Visado v INNER JOIN ")
            sb.Append(" Conceptos_Economicos c ON v.Id_Concepto = c.id_Concepto INNER JOIN ")
            sb.Append(" Tipos_Conceptos_Economicos t ON c.Id_Tipo_Concepto = t.id_Tipo_Concepto ON ARQ_Colegiados.Id_Entidad = c.Id_Entidad_Destino AND ")
            sb.Append(" d.Id_Expediente = v.Id_Expediente And d.Id_Documento = v.Id_Documento ")
            sb.Append(" WHERE t.identificador = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdentificador) & " ")
            ' A NULL canal is kept explicitly. With d.id_canal <> 4 alone, NULL compares as
            ' unknown and those documents would drop out. The literal 4 is appended as plain text.
            sb.Append(" And  ( d.id_canal<> " & CStr(4) & " or d.id_canal is null) ")
            sb.Append(" AND c.id_delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion) & " ")
            ' Both ends of the range are inclusive. If fecha holds a time, a dtFechaFinal at
            ' midnight leaves out later entries on that final day. For example, with an end of
            ' 00:00 on day 31, a concept dated 31 at 10:00 is not returned.
            sb.Append(" AND c.fecha >= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")
            sb.Append(" AND c.fecha <= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " ")
            sb.Append(" AND (c.estatus_concepto = " & Database.Item("DBCentral").QueryLiteral.FromString("A") & " ")
            sb.Append(" OR c.estatus_concepto = " & Database.Item("DBCentral").QueryLiteral.FromString("P") & ") ")
            sb.Append(" order by id_entidad_Destino")

            'Asignamos la select como el comando
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            'liberamos recursos utilizados
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            'Enviamos la excepcion tratada
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            'liberamos recursos utilizados
            If Not sb Is Nothing Then sb = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Counterpart of the liquidation query for canal 4 documents: same range, status and
    ''' delegation filters, but no identificador filter and no DISTINCT. A concept therefore appears
    ''' once for each matching document and colegiado pair.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosEntreFechasParaDomiciliacion( _
        ByVal dtFechaInicial As DateTime, _
        ByVal dtFechaFinal As DateTime, _
        ByVal iIdDelegacion As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder

        Try
            'creamos el comando 
            sb = New StringBuilder(222)
            'montamos el select
            sb.Append(" SELECT ")
            sb.Append("  C.Id_Concepto, Id_Entidad_Emisora,Id_Entidad_Destino,  ")
            sb.Append(" Importe,importe_Irpf as Irpf, Iva, T.Id_Tipo_Concepto,Fecha ,t.identificador,c.id_delegacion,v.id_expediente,v.id_documento")
            sb.Append(" FROM         Conceptos_Economicos c INNER JOIN ")
            sb.Append(" Conceptos_Economicos_Visado v ON c.id_Concepto = v.Id_Concepto INNER JOIN ")
            sb.Append(" Documentos_Colegiados d ON v.Id_Documento = d.Id_Documento AND v.Id_Expediente = d.Id_Expediente INNER JOIN ")
            sb.Append(" Tipos_Conceptos_Economicos T ON c.Id_Tipo_Concepto = T.id_Tipo_Concepto INNER JOIN ")
            sb.Append(" ARQ_Colegiados ON d.Id_Colegiado = ARQ_Colegiados.Id_Colegiado AND c.Id_Entidad_Destino = ARQ_Colegiados.Id_Entidad ")
            ' Equality excludes documents with a NULL canal. Those documents are picked up by the
            ' liquidation query above instead.
            sb.Append(" WHERE d.id_canal= " & Database.Item("DBCentral").QueryLiteral.FromNumber(4) & " ")
            sb.Append(" AND c.fecha >= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")
            sb.Append(" AND c.fecha <= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " ")
            sb.Append(" AND (c.estatus_concepto = " & Database.Item("DBCentral").QueryLiteral.FromString("A") & " ")
            sb.Append(" OR c.estatus_concepto = " & Database.Item("DBCentral").QueryLiteral.FromString("P") & ") ")
            sb.Append(" AND c.id_delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion) & " ")
            sb.Append(" order by id_entidad_Destino")

            'Asignamos la select como el comando
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            'liberamos recursos utilizados
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            'Enviamos la excepcion tratada
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            'liberamos recursos utilizados
            If Not sb Is Nothing Then sb = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Same columns, joins and filters as the date-range domiciliation query, but restricted to one
    ''' document of one expediente instead of a date range.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosDocumentoParaDomiciliacion( _
        ByVal iIdExpediente As Integer, _
        ByVal iIdDocumento As Integer, _
        ByVal iIdDelegacion As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder

        Try
            'creamos el comando 
            sb = New StringBuilder(222)
            'montamos el select
            sb.Append(" SELECT ")
            sb.Append("  C.Id_Concepto, Id_Entidad_Emisora,Id_Entidad_Destino,  ")
            sb.Append(" Importe,importe_Irpf as Irpf, Iva, T.Id_Tipo_Concepto,Fecha ,t.identificador,c.id_delegacion,v.id_expediente,v.id_documento")
            sb.Append(" FROM         Conceptos_Economicos c INNER JOIN ")
            sb.Append(" Conceptos_Economicos_Visado v ON c.id_Concepto = v.Id_Concepto INNER JOIN ")
            sb.Append(" Documentos_Colegiados d ON v.Id_Documento = d.Id_Documento AND v.Id_Expediente = d.Id_Expediente INNER JOIN ")
            sb.Append(" Tipos_Conceptos_Economicos T ON c.Id_Tipo_Concepto = T.id_Tipo_Concepto INNER JOIN ")
            sb.Append(" ARQ_Colegiados ON d.Id_Colegiado = ARQ_Colegiados.Id_Colegiado AND c.Id_Entidad_Destino = ARQ_Colegiados.Id_Entidad ")
            sb.Append(" WHERE d.id_canal= " & Database.Item("DBCentral").QueryLiteral.FromNumber(4) & " ")
            ' Document and expediente are both fixed. With the canal 4 condition, a document on
            ' any other canal returns no rows.
            sb.Append(" AND v.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            sb.Append(" AND v.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sb.Append(" AND (c.estatus_concepto = " & Database.Item("DBCentral").QueryLiteral.FromString("A") & " ")
            sb.Append(" OR c.estatus_concepto = " & Database.Item("DBCentral").QueryLiteral.FromString("P") & ") ")
            sb.Append(" AND c.id_delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion) & " ")
            sb.Append(" order by id_entidad_Destino")


            'Asignamos la select como el comando
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            'liberamos recursos utilizados
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            'Enviamos la excepcion tratada
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            'liberamos recursos utilizados
            If Not sb Is Nothing Then sb = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' SQL Server form of the per-document query. Each concept's emitter and receiver display names
    ''' are built from whichever person or organisation row its entity has.
    ''' </summary>
    Public Function dbCmdSelectConceptoEconomicosDocumentoIdentificadorSqlServer(ByVal iIdExpediente As Integer, _
                ByVal iIdDocumento As Integer, ByVal iIdentificador As Integer, ByVal sStatus As String) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder

        Try
            'creamos el comando 
            sb = New StringBuilder(222)
            'montamos el select
            sb.Append(" SELECT ")
            sb.Append("  C.Id_Concepto, Id_Entidad_Emisora,Id_Entidad_Destino,  ")
            ' The entity type selects the name source: 1 gives "apellido1 apellido2, nombre" from
            ' the person row, 2 gives the organisation name, and any other type yields NULL. For
            ' example, de1.id_tipo_entidad = 2 sets Emite to o1.nombre.
            sb.Append(" Emite=Case de1.id_tipo_entidad When  1 then p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre ")
            sb.Append("                                  When  2 then o1.nombre")
            sb.Append("        End, ")
            sb.Append(" Recibe=Case de2.id_tipo_entidad When  1 then p2.apellido1+' '+p2.apellido2+', '+ p2.Nombre ")
            sb.Append("                                  When  2 then o2.nombre")
            sb.Append("        End, ")
            sb.Append(" Importe,importe_Irpf as Irpf, Iva, T.Id_Tipo_Concepto,Fecha ,t.identificador,c.id_delegacion")
            sb.Append(" FROM ")
            ' Comma-separated tables. The joins are expressed in the WHERE clause, with a
            ' p1/o1/de1 set for the emitter and a p2/o2/de2 set for the receiver.
            sb.Append(" Conceptos_Economicos c, Tipos_Conceptos_Economicos T ,conceptos_Economicos_visado v,")
            sb.Append(" datos_Entidades_personas p1, datos_entidades_organismos o1, datos_entidades_entidades de1 , ")
            sb.Append(" datos_Entidades_personas p2, datos_entidades_organismos o2, datos_entidades_entidades de2  ")
            sb.Append(" WHERE ")
            sb.Append(" c.id_concepto=v.id_concepto ")
            sb.Append(" AND c.id_tipo_concepto= t.id_tipo_concepto ")
            sb.Append(" AND c.id_entidad_emisora = de1.id_entidad ")
            ' *= is the legacy T-SQL left outer join: every de1 row is kept even when it has no
            ' person or organisation row. The CASE then reads only the side that matches the
            ' entity type.
            sb.Append(" AND de1.id_entidad*=p1.id_entidad ")
            sb.Append(" AND de1.id_entidad*=o1.id_entidad ")
            sb.Append(" AND c.id_entidad_destino = de2.id_entidad ")
            sb.Append(" AND de2.id_entidad*=p2.id_entidad ")
            sb.Append(" AND de2.id_entidad*=o2.id_entidad ")
            ' The four filters match the OleDB variant, so both providers return the same concepts
            ' for the same arguments.
            sb.Append(" AND v.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sb.Append(" AND v.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            sb.Append(" AND t.identificador = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdentificador) & " ")
            sb.Append(" AND c.estatus_concepto = " & Database.Item("DBCentral").QueryLiteral.FromString(sStatus) & " ")

            'Asignamos la select como el comando
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            'liberamos recursos utilizados
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            'Enviamos la excepcion tratada
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            'liberamos recursos utilizados
            If Not sb Is Nothing Then sb = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Reads one attribute value of the expediente that a concept is linked to. Isnull turns a NULL
    ''' value into 0, so a concept whose attribute row has valor NULL reads as 0.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoExpedienteAtributos(ByVal iIdConcepto As Integer, _
            ByVal iIdAtributo As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sb As StringBuilder

        Try
            'creamos el comando 
            sb = New StringBuilder(206)
            'montamos el select
            sb.Append("SELECT Isnull(valor,0) ")
            sb.Append(" FROM expedientes_atributos e, conceptos_Economicos_Visado c ")
            sb.Append(" WHERE ")
            sb.Append(" id_concepto = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConcepto) & " ")
            sb.Append(" AND id_atributo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAtributo))
            ' Legacy T-SQL outer join from the visado row to the expediente attributes.
            ' id_concepto and id_atributo are unqualified, so each must exist in only one of the
            ' two tables.
            sb.Append(" AND c.id_Expediente*=e.id_Expediente ")

            'Asignamos la select como el comando
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch exc As Exception
            'liberamos recursos utilizados
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            'Enviamos la excepcion tratada
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            'liberamos recursos utilizados
            If Not sb Is Nothing Then sb = Nothing
        End Try

        Return dbCmd
    End Function


End Module
