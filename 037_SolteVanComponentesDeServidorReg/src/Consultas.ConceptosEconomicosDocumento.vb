' Builds, without running them, the SELECT commands that list the economic concepts tied through
' the visa table to one expediente and one document, and wraps each in an IDbCommand from a named
' connection. An OleDB dialect (iif, isnull, format, bracketed names) and a SQL Server dialect
' (coalesce, convert, nested outer joins) both appear, and
' dbCmdSelectConceptosEconomicosDocumentoConResumen chooses between the two summary builders from
' the provider of the DBCentral connection. The two variants ending in nav read a single concept
' table through the dynamicsnav.. prefix on the DBCentralNavision connection and fill missing
' columns with constants. Every builder inlines the integer ids as literals and optionally adds
' filters on the concept type's automatico and editable flags. Each returns the command without
' executing or disposing it. On any error it logs the exception with SaveErrorInLogFile and throws
' a new Log.LogSavedException in its place.
Imports System.IO
Imports System.Text
Imports Generic
Imports Generic.Resources
Imports Generic.Databases
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad.Consultas


Partial Public Module Consultas

#Region " Consultas para ConceptosEconomicosVisados "
    ''' <DS>17/12/2007</DS>
    ''' <FUN>dbCmdSelectConceptosEconomicosDocumentoOleDB</FUN>            
    ''' <VR>IDbCommand</VR>        
    ''' <AR>La consulta que selecciona los conceptos económicos asociados a un documento para guardar el Json
    ''' adjunto a un expediente.</AR>
    ''' <RM>Consulta que selecciona los conceptos económicos asociados a un documento para guardar el Json
    ''' adjunto a un expediente en formato access.</RM>
    ''' <DV>Lanzada en: <list>
    '''                      <item>ObtenerConceptosEconomicosDocumento_JSON_OleDB</item>
    '''                      <item>ObtenerConceptosEconomicosDocumento_JSON_SQLServer</item>
    '''           </list></DV>
    ''' <AS>17/12/2007</AS>
    Public Function dbCmdSelectConceptosEconomicosDocumentoOleDB(ByVal iidExpediente As Integer, _
                                                      ByVal iIdDocumento As Integer, _
                                                      ByVal bSoloAutomaticos As Boolean, _
                                                      ByVal bSoloEditables As Boolean) As IDbCommand

        Dim dbCmd As IDbCommand = Nothing
        Dim sqlSelect As StringBuilder
        Try
            ' The capacity is only the starting size of the buffer; the StringBuilder grows if the
            ' query text turns out longer.
            sqlSelect = New StringBuilder(3380)
            ' Column order in this SELECT is what readers of the result see: ids first, then the
            ' entity, issuer and receiver names, then the amounts, date, status and the type
            ' fields.
            sqlSelect.Append("Select conceptos_economicos_visado.id_expediente , conceptos_economicos_visado.id_documento ")
            sqlSelect.Append(", conceptos_economicos.id_concepto , conceptos_economicos.id_entidad_emisora ")
            sqlSelect.Append(", conceptos_economicos.id_entidad_destino,  ")
            ' Entidad depends on the concept type: when its identificador equals 5 the colegiado
            ' id from arq_colegiados is formatted as text, otherwise the NIF of the destination
            ' entity is used.
            sqlSelect.Append(" iif ( [tipos_conceptos_economicos].[identificador] ")
            sqlSelect.Append("= " & 5 & " , format ( [arq_colegiados].[id_colegiado] ) , [datos_entidades_entidades].[nif] ")
            sqlSelect.Append(") As Entidad, ")
            ' Emite tries the issuer as a person, "Apellido1 Apellido2, Nombre". In this dialect +
            ' yields Null if any part is Null, so a missing surname or name makes isnull true and
            ' the issuer's organismo name is used instead.
            sqlSelect.Append(" iif ( isnull ( [DATOS_ENTIDADES_PERSONAS_1].[APELLIDO1]+' ")
            sqlSelect.Append("'+[DATOS_ENTIDADES_PERSONAS_1].[APELLIDO2] +', '+[Datos_Entidades_Personas_1].[Nombre])")
            sqlSelect.Append(" , [datos_entidades_organismos_1].[nombre] , [DATOS_ENTIDADES_PERSONAS_1].[APELLIDO1]+' ")
            sqlSelect.Append("'+[DATOS_ENTIDADES_PERSONAS_1].[APELLIDO2]+', '+[Datos_Entidades_Personas_1].[Nombre]) ")
            ' Recibe uses the same person-or-organismo fallback as Emite, but reads the
            ' destination entity joined without alias instead of the _1 aliases used for the
            ' issuer.
            sqlSelect.Append(" AS Emite , iif ( isnull ( [DATOS_ENTIDADES_PERSONAS].[APELLIDO1]+' ")
            sqlSelect.Append("'+[DATOS_ENTIDADES_PERSONAS].[APELLIDO2]+', '+[Datos_Entidades_Personas].[Nombre]) ")
            sqlSelect.Append(" , [datos_entidades_organismos].[nombre] , [DATOS_ENTIDADES_PERSONAS].[APELLIDO1]+' ")
            sqlSelect.Append("'+[DATOS_ENTIDADES_PERSONAS].[APELLIDO2] +', '+[Datos_Entidades_Personas].[Nombre])")
            sqlSelect.Append(" AS Recibe , conceptos_economicos.descripcion , conceptos_economicos.importe ")
            sqlSelect.Append(", conceptos_economicos.importe_irpf AS irpf , conceptos_economicos.iva ")
            ' The total is importe minus the IRPF withholding plus IVA, for example 100 - 15 + 21
            ' = 106. If any of the three is Null, the total is Null too.
            sqlSelect.Append(", [conceptos_economicos].[importe]-[conceptos_economicos].[importe_irpf]+[conceptos_economicos].[iva] ")
            sqlSelect.Append("AS total , conceptos_economicos.fecha , conceptos_economicos.estatus_concepto ")
            sqlSelect.Append("AS estatus , tipos_conceptos_economicos.identificador ,tipos_conceptos_economicos.automatico,tipos_conceptos_economicos.Id_Tipo_Concepto")
            sqlSelect.Append(" , Conceptos_Economicos.id_concepto_relacionado,Conceptos_Economicos.id_Delegacion, Conceptos_Economicos.id_Delegacion_economica ")
            ' The parenthesised join nesting is what this dialect requires to combine more than
            ' two tables. Changing a bracket changes which join an ON clause belongs to.
            sqlSelect.Append("FROM ( tipos_conceptos_economicos ")
            ' The destination entity is joined with INNER JOIN, so a concept whose
            ' id_entidad_destino has no row in datos_entidades_entidades is not returned. The
            ' organismo and colegiado lookups are LEFT JOINs and may stay Null.
            sqlSelect.Append("INNER JOIN ( ( ( ( ( conceptos_economicos ")
            sqlSelect.Append("INNER JOIN datos_entidades_entidades ON conceptos_economicos.id_entidad_destino ")
            sqlSelect.Append("= datos_entidades_entidades.id_entidad ) ")
            sqlSelect.Append("LEFT JOIN datos_entidades_organismos ON datos_entidades_entidades.id_entidad ")
            sqlSelect.Append("= datos_entidades_organismos.id_entidad ) ")
            sqlSelect.Append("LEFT JOIN arq_colegiados ON datos_entidades_entidades.id_entidad = arq_colegiados.id_colegiado ")
            sqlSelect.Append(") ")
            ' The issuer side joins datos_entidades_entidades a second time under the _1 aliases,
            ' so issuer and receiver names can be read from the same row. The issuer entity must
            ' exist (INNER JOIN), while its person and organismo rows are optional.
            sqlSelect.Append("INNER JOIN ( ( datos_entidades_entidades AS datos_entidades_entidades_1 ")
            sqlSelect.Append("LEFT JOIN datos_entidades_personas AS datos_entidades_personas_1 ON datos_entidades_entidades_1.id_entidad ")
            sqlSelect.Append("= datos_entidades_personas_1.id_entidad ) ")
            sqlSelect.Append("LEFT JOIN datos_entidades_organismos AS datos_entidades_organismos_1 ON ")
            sqlSelect.Append("DATOS_ENTIDADES_ENTIDADES_1.ID_ENTIDAD = datos_entidades_organismos_1.id_entidad ")
            sqlSelect.Append(") ON conceptos_economicos.id_entidad_emisora = datos_entidades_entidades_1.id_entidad ")
            sqlSelect.Append(") ")
            ' The INNER JOIN to conceptos_economicos_visado limits the rows to concepts that have
            ' a visa row; the WHERE below then selects by that row's expediente and document.
            sqlSelect.Append("INNER JOIN conceptos_economicos_visado ON conceptos_economicos.id_concepto ")
            sqlSelect.Append("= conceptos_economicos_visado.id_concepto ) ON tipos_conceptos_economicos.id_tipo_concepto ")
            sqlSelect.Append("= conceptos_economicos.id_tipo_concepto ) ")
            ' The destination person is joined last and outside the nested block. It feeds Recibe
            ' and the ORDER BY.
            sqlSelect.Append("LEFT JOIN datos_entidades_personas ON datos_entidades_entidades.id_entidad ")
            sqlSelect.Append("= datos_entidades_personas.id_entidad ")
            sqlSelect.Append("WHERE ( ( ( conceptos_economicos_visado.id_expediente ) = ")
            ' The ids are Integer parameters, so appending them directly puts plain numeric
            ' literals in the text, for example id_expediente ) = 1234.
            sqlSelect.Append(iidExpediente)
            sqlSelect.Append(" ")
            sqlSelect.Append(") AND ( ( conceptos_economicos_visado.id_documento ) = ")
            sqlSelect.Append(iIdDocumento)
            sqlSelect.Append(" ")
            sqlSelect.Append(")")
            ' Each optional filter is added inside the outer WHERE parenthesis, which is closed
            ' only after both flags are checked. Both may apply together, and with both False
            ' every visa-linked concept of the document is returned.
            If bSoloAutomaticos Then sqlSelect.Append(" AND (( tipos_conceptos_economicos.automatico)=1) ")
            If bSoloEditables Then sqlSelect.Append(" AND (( tipos_conceptos_economicos.editable)=1) ")
            sqlSelect.Append(")")
            ' The rows are sorted by the receiver's person name, or by its organismo name when the
            ' person concatenation is Null, and then by the concept description.
            sqlSelect.Append("ORDER BY iif ( isnull ( [DATOS_ENTIDADES_PERSONAS].[APELLIDO1]+' '+[DATOS_ENTIDADES_PERSONAS].[APELLIDO2]+' ")
            sqlSelect.Append(", '+[DATOS_ENTIDADES_PERSONAS].[NOMBRE] ) , [datos_entidades_organismos].[nombre] ")
            sqlSelect.Append(", [DATOS_ENTIDADES_PERSONAS].[APELLIDO1]+' '+[DATOS_ENTIDADES_PERSONAS].[APELLIDO2]+' ")
            sqlSelect.Append(", '+[DATOS_ENTIDADES_PERSONAS].[NOMBRE] ) , conceptos_economicos.descripcion; ")
            sqlSelect.Append("")

            ' The command is created on the connection registered as DBCentral; the caller
            ' executes and disposes it.
            dbCmd = Database.Item("DBCentral").NewCommand(sqlSelect.ToString())
        Catch ex As Exception
            If (Not dbCmd Is Nothing) Then
                dbCmd.Dispose() : dbCmd = Nothing
            End If
            ' The original exception is written to the log and is not attached to the exception
            ' that is thrown, so callers only receive a LogSavedException.
            SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sqlSelect = Nothing
        End Try
        Return dbCmd
    End Function


    ''' <DS>13/03/2009</DS>
    ''' <FUN>dbCmdSelectConceptosEconomicosDocumentoConResumen</FUN>            
    ''' <VR>IDbCommand</VR>        
    ''' <AR>Devuelve un comando con la consulta que obtiene los
    ''' conceptos económicos de un documento, con su resumen de tortafen</AR>        
    ''' <RM>Devuelve un comando con la consulta que obtiene los
    ''' conceptos económicos de un documento, con su resumen de tortafen</RM>        
    ''' <DV>Lanzada en: <list>
    '''    <item>SelectConceptosEconomicosDocumentoConResumen</item>
    ''' </list></DV>
    ''' <AS>13/03/2009</AS>
    Public Function dbCmdSelectConceptosEconomicosDocumentoConResumen(ByVal iIdExpediente As Integer, _
                                                                      ByVal iIdDocumento As Integer, _
                                                                      ByVal bSoloAutomaticos As Boolean, _
                                                                      ByVal bSoloEditables As Boolean) As IDbCommand

        ' This method only dispatches; the two builders it calls return result sets with the same
        ' names for their shared columns.
        Try

            ' Only the SqlServer provider gets the SQL Server text; every other provider of
            ' DBCentral gets the OleDB text.
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectConceptosEconomicosDocumentoConResumenSqlServer(iIdExpediente, iIdDocumento, bSoloAutomaticos, bSoloEditables)
            Else
                Return dbCmdSelectConceptosEconomicosDocumentoConResumenOleDB(iIdExpediente, iIdDocumento, bSoloAutomaticos, bSoloEditables)
            End If


        Catch ex As Exception
            ' An exception from either builder arrives here already logged as a LogSavedException,
            ' and it is logged again before a new one is thrown.
            SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function

    ''' <DS>13/03/2009</DS>
    ''' <FUN>dbCmdSelectConceptosEconomicosDocumentoConResumenOleDB</FUN>            
    ''' <VR>IDbCommand</VR>        
    ''' <AR>Devuelve un comando con la consulta que obtiene los
    ''' conceptos económicos de un documento, con su resumen de tortafen</AR>        
    ''' <RM>Devuelve un comando con la consulta que obtiene los
    ''' conceptos económicos de un documento, con su resumen de tortafen</RM>        
    ''' <DV>Lanzada en: <list>
    '''    <item>SelectConceptosEconomicosDocumentoConResumen</item>
    ''' </list></DV>
    ''' <AS>13/03/2009</AS>
    Public Function dbCmdSelectConceptosEconomicosDocumentoConResumenOleDB(ByVal iIdExpediente As Integer, _
                                                                           ByVal iIdDocumento As Integer, _
                                                                           ByVal bSoloAutomaticos As Boolean, _
                                                                           ByVal bSoloEditables As Boolean) As IDbCommand

        Dim dbCmd As IDbCommand = Nothing
        Dim sqlSelect As StringBuilder
        Try
            ' The SELECT follows dbCmdSelectConceptosEconomicosDocumentoOleDB, with two
            ' exceptions: Emite and Recibe here compose only "Apellido1 Apellido2" without Nombre,
            ' and a summary number is added.
            sqlSelect = New StringBuilder(4003)
            sqlSelect.Append("SELECT conceptos_economicos_visado.id_expediente , conceptos_economicos_visado.id_documento ")
            sqlSelect.Append(", conceptos_economicos.id_concepto , conceptos_economicos.id_entidad_emisora ")
            sqlSelect.Append(", conceptos_economicos.id_entidad_destino ,")
            sqlSelect.Append(" iif ( [tipos_conceptos_economicos].[identificador] ")
            sqlSelect.Append("= " & 5 & " , format ( [arq_colegiados].[id_colegiado] ) , [datos_entidades_entidades].[nif] ")
            sqlSelect.Append(") AS entidad, ")
            ' If either surname is Null the whole concatenation is Null, and the issuer's
            ' organismo name is used.
            sqlSelect.Append(" iif ( isnull ( [DATOS_ENTIDADES_PERSONAS_1].[APELLIDO1]+' ")
            sqlSelect.Append("'+[DATOS_ENTIDADES_PERSONAS_1].[APELLIDO2]")
            sqlSelect.Append(") , [datos_entidades_organismos_1].[nombre] , [DATOS_ENTIDADES_PERSONAS_1].[APELLIDO1]+' ")
            sqlSelect.Append("'+[DATOS_ENTIDADES_PERSONAS_1].[APELLIDO2] ")
            sqlSelect.Append(") AS emite , iif ( isnull ( [DATOS_ENTIDADES_PERSONAS].[APELLIDO1]+' ")
            sqlSelect.Append("'+[DATOS_ENTIDADES_PERSONAS].[APELLIDO2] ")
            sqlSelect.Append(") , [datos_entidades_organismos].[nombre] , [DATOS_ENTIDADES_PERSONAS].[APELLIDO1]+' ")
            sqlSelect.Append("'+[DATOS_ENTIDADES_PERSONAS].[APELLIDO2] ")
            sqlSelect.Append(") AS recibe , conceptos_economicos.descripcion , conceptos_economicos.importe ")
            sqlSelect.Append(", conceptos_economicos.importe_irpf AS irpf , conceptos_economicos.iva ")
            sqlSelect.Append(", [conceptos_economicos].[importe]-[conceptos_economicos].[importe_irpf]+[conceptos_economicos].[iva] ")
            sqlSelect.Append("AS total , conceptos_economicos.fecha , conceptos_economicos.estatus_concepto ")
            ' Resumen prefers the liquidación number and falls back to the external summary
            ' number. For example, liquidacion_num Null and resumen_num 12 gives 12, and if both
            ' are Null the column is Null.
            sqlSelect.Append("AS estatus , iif ( isnull ( [resumenes_tortafen_liquidaciones].[liquidacion_num] ")
            sqlSelect.Append(") , [resumenes_externos].[resumen_num] , [resumenes_tortafen_liquidaciones].[liquidacion_num] ")
            ' Facturado is always the constant 0 here; no invoice table is read in this query.
            sqlSelect.Append(") AS resumen , 0 as Facturado, conceptos_economicos.id_concepto_relacionado , conceptos_economicos.id_delegacion ")
            sqlSelect.Append(", tipos_conceptos_economicos.identificador , tipos_conceptos_economicos.automatico ")
            sqlSelect.Append(", tipos_conceptos_economicos.id_tipo_concepto ")
            sqlSelect.Append("FROM ( tipos_conceptos_economicos ")
            ' Four extra nesting levels make room for the summary tables. They are all LEFT JOINs,
            ' so a concept without a summary is still returned with a Null Resumen.
            sqlSelect.Append("INNER JOIN ( ( ( ( ( ( ( ( ( conceptos_economicos ")
            sqlSelect.Append("INNER JOIN datos_entidades_entidades ON conceptos_economicos.id_entidad_destino ")
            sqlSelect.Append("= datos_entidades_entidades.id_entidad ) ")
            sqlSelect.Append("LEFT JOIN datos_entidades_organismos ON datos_entidades_entidades.id_entidad ")
            sqlSelect.Append("= datos_entidades_organismos.id_entidad ) ")
            sqlSelect.Append("LEFT JOIN arq_colegiados ON datos_entidades_entidades.id_entidad = arq_colegiados.id_colegiado ")
            sqlSelect.Append(") ")
            sqlSelect.Append("INNER JOIN ( ( datos_entidades_entidades AS datos_entidades_entidades_1 ")
            sqlSelect.Append("LEFT JOIN datos_entidades_personas AS datos_entidades_personas_1 ON datos_entidades_entidades_1.id_entidad ")
            sqlSelect.Append("= datos_entidades_personas_1.id_entidad ) ")
            sqlSelect.Append("LEFT JOIN datos_entidades_organismos AS datos_entidades_organismos_1 ON ")
            sqlSelect.Append("DATOS_ENTIDADES_ENTIDADES_1.ID_ENTIDAD = datos_entidades_organismos_1.id_entidad ")
            sqlSelect.Append(") ON conceptos_economicos.id_entidad_emisora = datos_entidades_entidades_1.id_entidad ")
            sqlSelect.Append(") ")
            sqlSelect.Append("INNER JOIN conceptos_economicos_visado ON conceptos_economicos.id_concepto ")
            sqlSelect.Append("= conceptos_economicos_visado.id_concepto ) ")
            ' A concept linked to several rows of resumenes_conceptos_economicos appears once per
            ' link, each with that summary's number.
            sqlSelect.Append("LEFT JOIN resumenes_conceptos_economicos ON conceptos_economicos.id_concepto ")
            sqlSelect.Append("= resumenes_conceptos_economicos.id_concepto ) ")
            sqlSelect.Append("LEFT JOIN resumenes_economicos ON resumenes_conceptos_economicos.id_resumen ")
            sqlSelect.Append("= resumenes_economicos.id_resumen ) ")
            ' Both the liquidación table and the external summaries table are matched on the same
            ' id_resumen, so a summary can find its number in either table.
            sqlSelect.Append("LEFT JOIN resumenes_tortafen_liquidaciones ON resumenes_economicos.id_resumen ")
            sqlSelect.Append("= resumenes_tortafen_liquidaciones.id_resumen_tortafen ) ")
            sqlSelect.Append("LEFT JOIN resumenes_externos ON resumenes_economicos.id_resumen = resumenes_externos.id_resumen_externo ")
            sqlSelect.Append(") ON tipos_conceptos_economicos.id_tipo_concepto = conceptos_economicos.id_tipo_concepto ")
            sqlSelect.Append(") ")
            sqlSelect.Append("LEFT JOIN datos_entidades_personas ON datos_entidades_entidades.id_entidad ")
            sqlSelect.Append("= datos_entidades_personas.id_entidad ")
            ' Here the WHERE parentheses close before the optional filters are appended. They are
            ' simply ANDed after it, which gives the same result as the nested form in the first
            ' builder.
            sqlSelect.Append("WHERE ( ( ( conceptos_economicos_visado.id_expediente ) = ")
            sqlSelect.Append(iIdExpediente)
            sqlSelect.Append(" ")
            sqlSelect.Append(") AND ( ( conceptos_economicos_visado.id_documento ) = ")
            sqlSelect.Append(iIdDocumento)
            sqlSelect.Append(" ")
            sqlSelect.Append(") ) ")
            If bSoloAutomaticos Then sqlSelect.Append(" AND (( tipos_conceptos_economicos.AUTOMATICO = 1 ))")
            If bSoloEditables Then sqlSelect.Append(" AND (( tipos_conceptos_economicos.EDITABLE = 1 )) ")
            ' The sort matches the first builder: the receiver's person or organismo name, then
            ' the description.
            sqlSelect.Append("ORDER BY iif ( isnull ( [DATOS_ENTIDADES_PERSONAS].[APELLIDO1]+' '+[DATOS_ENTIDADES_PERSONAS].[APELLIDO2]+' ")
            sqlSelect.Append(", '+[DATOS_ENTIDADES_PERSONAS].[NOMBRE] ) , [datos_entidades_organismos].[nombre] ")
            sqlSelect.Append(", [DATOS_ENTIDADES_PERSONAS].[APELLIDO1]+' '+[DATOS_ENTIDADES_PERSONAS].[APELLIDO2]+' ")
            sqlSelect.Append(", '+[DATOS_ENTIDADES_PERSONAS].[NOMBRE] ) , conceptos_economicos.descripcion; ")
            sqlSelect.Append("")

            dbCmd = Database.Item("DBCentral").NewCommand(sqlSelect.ToString())
        Catch ex As Exception
            If (Not dbCmd Is Nothing) Then
                dbCmd.Dispose() : dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sqlSelect = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <DS>13/03/2009</DS>
    ''' <FUN>dbCmdSelectConceptosEconomicosDocumentoConResumenSqlServer</FUN>            
    ''' <VR>IDbCommand</VR>        
    ''' <AR>Devuelve un comando con la consulta que obtiene los
    ''' conceptos económicos de un documento, con su resumen de tortafen</AR>        
    ''' <RM>Devuelve un comando con la consulta que obtiene los
    ''' conceptos económicos de un documento, con su resumen de tortafen</RM>        
    ''' <DV>Lanzada en: <list>
    '''    <item>SelectConceptosEconomicosDocumentoConResumen</item>
    ''' </list></DV>
    ''' <AS>13/03/2009</AS>
    Public Function dbCmdSelectConceptosEconomicosDocumentoConResumenSqlServer(ByVal iIdExpediente As Integer, _
                                                                               ByVal iIdDocumento As Integer, _
                                                                               ByVal bSoloAutomaticos As Boolean, _
                                                                               ByVal bSoloEditables As Boolean) As IDbCommand

        Dim dbCmd As IDbCommand = Nothing
        Dim sqlSelect As StringBuilder
        Try

            ' The SQL Server text uses short aliases: v visa, c concept, t type, pd/od the
            ' destination person and organismo, pe/oe the issuer person and organismo, rc the
            ' concept-summary link, r the summary, l liquidaciones, e external summaries.
            sqlSelect = New StringBuilder(1182)
            sqlSelect.Append(" Select ")
            ' The ids are converted to varchar, so the first two columns come back as text rather
            ' than integers, and they are unnamed.
            sqlSelect.Append(" convert(varchar,v.Id_Expediente), convert(varchar,v.Id_Documento), c.Id_Concepto, Id_Entidad_Emisora,Id_Entidad_Destino,  ")
            ' Entidad is always an empty string in this dialect; the NIF or colegiado lookup of
            ' the OleDB text is not done.
            sqlSelect.Append(" '' as Entidad, ")
            ' coalesce picks the issuer's person name unless the concatenation is NULL (under the
            ' default SQL Server null-concatenation setting, any NULL part makes it NULL), and
            ' then uses the organismo name.
            sqlSelect.Append(" coalesce(pe.apellido1+' '+pe.apellido2+', '+ pe.Nombre,oe.nombre) as Emite, ")
            sqlSelect.Append(" coalesce(pd.apellido1+' '+pd.apellido2+', '+ pd.Nombre,od.nombre) as Recibe, ")
            sqlSelect.Append(" c.Descripcion,c.Importe,c.Importe_Irpf as Irpf, c.Iva, c.Importe-c.Importe_Irpf+c.Iva as Total,c.Fecha , C.Estatus_Concepto as Estatus, ")
            ' The column set and order differ from the OleDB summary query: identificador is text,
            ' the constant Nav is 0, and id_delegacion_economica is added at the end. Readers that
            ' access columns by name are unaffected.
            sqlSelect.Append(" coalesce(l.liquidacion_num,e.resumen_num) as Resumen, 0 as Facturado,convert(varchar,t.identificador) as identificador, 0 as Nav,T.automatico,T.Id_Tipo_Concepto,c.id_concepto_relacionado,c.id_Delegacion, c.id_delegacion_economica  ")
            sqlSelect.Append(" FROM ")
            ' The joins are nested with their ON clauses deferred. v, c and t are inner-joined, so
            ' every row needs a concept and a type. The RIGHT OUTER JOIN keeps those rows even
            ' without a destination person.
            sqlSelect.Append(" Resumenes_Externos e RIGHT OUTER JOIN ")
            sqlSelect.Append("Resumenes_Tortafen_Liquidaciones l RIGHT OUTER JOIN ")
            ' The summary tables are attached by FULL OUTER JOINs through rc and r. A concept with
            ' several summary links gives one row per link, and a concept without links still
            ' appears with a NULL Resumen.
            sqlSelect.Append("Resumenes_Economicos r ON l.Id_Resumen_Tortafen = r.Id_Resumen ON e.Id_Resumen_Externo = r.Id_Resumen FULL OUTER JOIN ")
            sqlSelect.Append("Resumenes_Conceptos_Economicos rc FULL OUTER JOIN ")
            sqlSelect.Append("DATOS_ENTIDADES_Personas pd RIGHT OUTER JOIN ")
            sqlSelect.Append("Conceptos_Economicos_Visado v INNER JOIN ")
            sqlSelect.Append("Conceptos_Economicos c INNER JOIN ")
            sqlSelect.Append("Tipos_Conceptos_Economicos t ON c.Id_Tipo_Concepto = t.id_Tipo_Concepto ON v.Id_Concepto = c.id_Concepto ON  ")
            sqlSelect.Append("pd.Id_Entidad = c.Id_Entidad_Destino LEFT OUTER JOIN ")
            sqlSelect.Append("DATOS_ENTIDADES_Organismos od ON c.Id_Entidad_Destino = od.Id_Entidad LEFT OUTER JOIN ")
            sqlSelect.Append("DATOS_ENTIDADES_Organismos oe ON c.Id_Entidad_Emisora = oe.Id_Entidad LEFT OUTER JOIN ")
            sqlSelect.Append("DATOS_ENTIDADES_Personas pe ON c.Id_Entidad_Emisora = pe.Id_Entidad ON rc.Id_Concepto = c.id_Concepto ON  ")
            sqlSelect.Append("r.Id_Resumen = rc.Id_Resumen ")
            sqlSelect.Append(" WHERE ")
            ' Each id is turned into text by the DBCentral connection's QueryLiteral.FromNumber
            ' before being appended.
            sqlSelect.Append(" ID_EXPEDIENTE = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sqlSelect.Append(" AND ID_DOCUMENTO = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' The flag filters are plain ANDs; with both False no condition on the type is added.
            If bSoloAutomaticos Then sqlSelect.Append(" AND T.AUTOMATICO = 1")
            If bSoloEditables Then sqlSelect.Append(" AND T.EDITABLE = 1")
            ' Recibe refers to the output alias, which SQL Server accepts in ORDER BY. Ties on the
            ' receiver are broken by concept id, unlike the OleDB text, which sorts by
            ' description.
            sqlSelect.Append(" order by Recibe,c.Id_Concepto ")

            dbCmd = Database.Item("DBCentral").NewCommand(sqlSelect.ToString())
        Catch ex As Exception
            If (Not dbCmd Is Nothing) Then
                dbCmd.Dispose() : dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sqlSelect = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <DS>13/03/2009</DS>
    ''' <FUN>dbCmdSelectConceptosEconomicosDocumentoConFacturaSqlServer</FUN>            
    ''' <VR>IDbCommand</VR>        
    ''' <AR>Devuelve un comando con la consulta que obtiene los
    ''' conceptos económicos de un documento, con su factura</AR>        
    ''' <RM>Devuelve un comando con la consulta que obtiene los
    ''' conceptos económicos de un documento, con su factura</RM>        
    ''' <AS>13/03/2009</AS>
    Public Function dbCmdSelectConceptosEconomicosDocumentoConFacturaSqlServer(ByVal iIdExpediente As Integer, _
                                                                               ByVal iIdDocumento As Integer, _
                                                                               ByVal sFiltro As String, _
                                                                               ByVal bSoloAutomaticos As Boolean, _
                                                                               ByVal bSoloEditables As Boolean) As IDbCommand

        Dim dbCmd As IDbCommand = Nothing
        Dim sqlSelect As StringBuilder
        Try

            ' This query returns the same leading columns as the SQL Server summary query, but it
            ' has an invoice number where that query has Resumen.
            sqlSelect = New StringBuilder(1182)
            sqlSelect.Append(" Select ")
            sqlSelect.Append(" convert(varchar,v.Id_Expediente), convert(varchar,v.Id_Documento), c.Id_Concepto, Id_Entidad_Emisora,Id_Entidad_Destino,  ")
            sqlSelect.Append(" '' as Entidad, ")
            sqlSelect.Append(" coalesce(pe.apellido1+' '+pe.apellido2+', '+ pe.Nombre,oe.nombre) as Emite, ")
            sqlSelect.Append(" coalesce(pd.apellido1+' '+pd.apellido2+', '+ pd.Nombre,od.nombre) as Recibe, ")
            sqlSelect.Append(" c.Descripcion,c.Importe,c.Importe_Irpf as Irpf, c.Iva, c.Importe-c.Importe_Irpf+c.Iva as Total,c.Fecha , C.Estatus_Concepto as Estatus, ")
            ' Factura is the invoice number, or an empty string when no invoice matched.
            ' Pago_Contado is always -1 and Forma_Pago is always empty here.
            sqlSelect.Append(" 0 as Facturado, Isnull(Num_Factura,'') as Factura,convert(varchar,t.identificador) as identificador, 0 as Nav,T.automatico,T.Id_Tipo_Concepto,c.id_concepto_relacionado,c.id_Delegacion, c.id_delegacion_economica, -1 as Pago_Contado, '' as Forma_Pago ")
            ' The invoices are inner-joined to rc first, so only summary links that carry a known
            ' invoice survive. The RIGHT OUTER JOIN then keeps every visa-linked concept whether
            ' or not it has one.
            sqlSelect.Append(" From Facturas_Tortafen INNER Join ")
            sqlSelect.Append(" Resumenes_Conceptos_Economicos As rc On Facturas_Tortafen.Id_Factura = rc.Id_Factura RIGHT OUTER Join ")
            sqlSelect.Append(" DATOS_ENTIDADES_Personas As pd RIGHT OUTER Join ")
            sqlSelect.Append(" Conceptos_Economicos_Visado As v INNER Join ")
            sqlSelect.Append(" Conceptos_Economicos As c INNER Join ")
            sqlSelect.Append(" Tipos_Conceptos_Economicos As t On c.Id_Tipo_Concepto = t.id_Tipo_Concepto ON v.Id_Concepto = c.id_Concepto ON pd.Id_Entidad = c.Id_Entidad_Destino LEFT OUTER Join ")
            sqlSelect.Append(" DATOS_ENTIDADES_Organismos As od On c.Id_Entidad_Destino = od.Id_Entidad LEFT OUTER Join ")
            sqlSelect.Append(" DATOS_ENTIDADES_Organismos As oe On c.Id_Entidad_Emisora = oe.Id_Entidad LEFT OUTER Join ")
            ' A concept with several invoiced summary links appears once per link.
            sqlSelect.Append(" DATOS_ENTIDADES_Personas As pe On c.Id_Entidad_Emisora = pe.Id_Entidad ON rc.Id_Concepto = c.id_Concepto LEFT OUTER Join ")
            sqlSelect.Append(" Resumenes_Economicos AS r ON rc.Id_Resumen = r.Id_Resumen ")
            sqlSelect.Append(" WHERE ")
            sqlSelect.Append(" ID_EXPEDIENTE = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sqlSelect.Append(" And ID_DOCUMENTO = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            If bSoloAutomaticos Then sqlSelect.Append(" And T.AUTOMATICO = 1")
            If bSoloEditables Then sqlSelect.Append(" And T.EDITABLE = 1")
            ' sFiltro is appended as raw SQL after And. It must be a complete condition that can
            ' refer to the aliases above. An empty string or Nothing adds nothing, because VB
            ' compares Nothing equal to "".
            If Not sFiltro = "" Then sqlSelect.Append(" And " & sFiltro & "")
            sqlSelect.Append(" order by Recibe, c.Id_Concepto ")

            dbCmd = Database.Item("DBCentral").NewCommand(sqlSelect.ToString())
        Catch ex As Exception
            If (Not dbCmd Is Nothing) Then
                dbCmd.Dispose() : dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sqlSelect = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <DS>13/04/2010</DS>
    ''' <FUN>dbCmdSelectConceptosEconomicosDocumentoConResumenSqlServernav</FUN>            
    ''' <VR>IDbCommand</VR>        
    ''' <AR>Devuelve un comando con la consulta que obtiene los
    ''' conceptos económicos de un documento en Navision</AR>        
    ''' <DV>Lanzada en: <list>
    '''    <item>ObtenerConceptosEconomicosDocumento_JSON_SQLServernav</item>
    ''' </list></DV>
    ''' <AS>13/04/2010</AS>
    Public Function dbCmdSelectConceptosEconomicosDocumentoConResumenSqlServernav(ByVal iIdExpediente As Integer, _
                                                                                  ByVal iIdDocumento As Integer, _
                                                                                  ByVal sFiltro As String) As IDbCommand

        Dim dbCmd As IDbCommand = Nothing
        Dim sqlSelect As StringBuilder
        Try

            ' The nav variant reads one concept table whose columns have spaces and accents. It
            ' renames them with aliases to the names used by the other queries, so the same
            ' readers can consume the result.
            sqlSelect = New StringBuilder(1182)
            sqlSelect.Append(" Select ")
            ' Entidad is an empty string here, as in the other SQL Server queries.
            sqlSelect.Append(" c.[Id Expediente] As Id_Expediente, c.[Id Documento] as  Id_Documento, c.[Id Concepto Económico] as Id_Concepto, [Id Entidad Emisora] as Id_Entidad_Emisora,[Id Entidad Destino] as Id_Entidad_Destino,  '' as Entidad, ")
            ' For concepts whose identificador is 5, the colegiado issues and the encargante
            ' receives; for any other identificador the issuer is the fixed text 'TORTAFEN' and
            ' the colegiado receives.
            sqlSelect.Append("  Emite = case [Identificador Concepto] ")
            sqlSelect.Append("WHEN  " & 5 & " THEN  [Nombre Colegiado]")
            sqlSelect.Append("ELSE  'TORTAFEN' end, ")
            sqlSelect.Append("  Recibe = case [Identificador Concepto] ")
            sqlSelect.Append("WHEN  " & 5 & " THEN [Nombre Encargante] ")
            sqlSelect.Append("ELSE [Nombre Colegiado] end, ")
            ' Irpf, iva and Total are built from the bracketed amount columns with the same rule:
            ' importe - IRPF + IVA.
            sqlSelect.Append("  c.Descripción,c.Importe,c.[Importe IRPF] as Irpf, c.[Importe IVA] as iva, c.Importe-c.[Importe IRPF]+c.[Importe IVA] as Total,c.[Fecha Concepto] as Fecha, C.[Estatus Concepto] as Estatus, ")
            ' Only concepts with identificador 5 get a summary, read from [Minuta Num_]; every
            ' other concept gets an empty string.
            sqlSelect.Append("  Resumen = case [Identificador Concepto] ")
            sqlSelect.Append("WHEN  " & 5 & " THEN  [Minuta Num_]")
            sqlSelect.Append("ELSE  '' end, ")
            ' Unlike the other queries, Facturado here is the stored column of the concept table,
            ' not a constant 0.
            sqlSelect.Append("  Facturado, ")
            ' Nav is 1 and automatico is 1 for every row. Id Tipo Concepto is 0, and an unnamed
            ' null sits where the other queries return id_concepto_relacionado. The two delegación
            ' codes are converted to int.
            sqlSelect.Append(" c.[Identificador Concepto] as identificador, 1 as Nav, 1 as automatico, 0 as [Id Tipo Concepto],null,convert(int,c.[Delegación tramitación]) as id_delegacion, convert(int,c.[Delegación ingreso]) as id_delegacion_economica ")
            sqlSelect.Append("  FROM ")
            ' The table is reached through the dynamicsnav.. prefix, so it is resolved by the
            ' server behind the DBCentralNavision connection.
            sqlSelect.Append(" dynamicsnav..[TORTAFEN$TORTAFEN File Concept]  c ")
            sqlSelect.Append(" WHERE c.[Id Expediente] = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sqlSelect.Append(" AND c.[Id Documento] = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' sFiltro is appended as raw SQL. It can use the alias c and the bracketed column
            ' names of this table, and an empty or Nothing value adds nothing.
            If Not sFiltro = "" Then sqlSelect.Append(" AND " & sFiltro & "")
            sqlSelect.Append(" order by c.[Id Concepto Economico] ")

            ' This command is created on DBCentralNavision rather than DBCentral, so the caller
            ' must execute it against that connection.
            dbCmd = Database.Item("DBCentralNavision").NewCommand(sqlSelect.ToString())
        Catch ex As Exception
            If (Not dbCmd Is Nothing) Then
                dbCmd.Dispose() : dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sqlSelect = Nothing
        End Try
        Return dbCmd

    End Function


    ''' <DS>16/04/2010</DS>
    ''' <FUN>dbCmdSelectConceptosEconomicosDocumentoConFacturaSqlServernav</FUN>            
    ''' <VR>IDbCommand</VR>        
    ''' <AR>Devuelve un comando con la consulta que obtiene los
    ''' conceptos económicos de un documento con factura en Navision</AR>        
    ''' <DV>Lanzada en: <list>
    '''    <item>ObtenerConceptosEconomicosDocumento_JSON_SQLServernav</item>
    ''' </list></DV>
    ''' <AS>16/04/2010</AS>
    Public Function dbCmdSelectConceptosEconomicosDocumentoConFacturaSqlServernav(ByVal iIdExpediente As Integer, _
                                                                                  ByVal iIdDocumento As Integer, _
                                                                                  ByVal sFiltro As String) As IDbCommand

        Dim dbCmd As IDbCommand = Nothing
        Dim sqlSelect As StringBuilder
        Try

            ' The column mapping is the same as
            ' dbCmdSelectConceptosEconomicosDocumentoConResumenSqlServernav, with Resumen replaced
            ' by Factura and two payment columns added.
            sqlSelect = New StringBuilder(1182)
            sqlSelect.Append(" Select ")
            sqlSelect.Append(" c.[Id Expediente] as Id_Expediente, c.[Id Documento] as  Id_Documento, c.[Id Concepto Económico] as Id_Concepto, [Id Entidad Emisora] as Id_Entidad_Emisora,[Id Entidad Destino] as Id_Entidad_Destino,  '' as Entidad, ")
            sqlSelect.Append("  Emite = case [Identificador Concepto] ")
            sqlSelect.Append("WHEN  " & 5 & " THEN  [Nombre Colegiado]")
            sqlSelect.Append("ELSE  'TORTAFEN' end, ")
            sqlSelect.Append("  Recibe = case [Identificador Concepto] ")
            sqlSelect.Append("WHEN  " & 5 & " THEN [Nombre Encargante] ")
            sqlSelect.Append("ELSE [Nombre Colegiado] end, ")
            sqlSelect.Append("  c.Descripción,c.Importe,c.[Importe IRPF] as Irpf, c.[Importe IVA] as iva, c.Importe-c.[Importe IRPF]+c.[Importe IVA] as Total,c.[Fecha Concepto] as Fecha, C.[Estatus Concepto] as Estatus, ")
            sqlSelect.Append("  Facturado, ")
            ' Concepts with identificador 5 never show an invoice. For any other identificador,
            ' the invoice line's [Document No_] is used, or an empty string when no line matched.
            sqlSelect.Append("  Factura = case [Identificador Concepto] ")
            sqlSelect.Append("WHEN  " & 5 & " THEN  '' ")
            sqlSelect.Append("ELSE  Isnull([Document No_],'') end, ")
            ' Pago_Contado and Forma_Pago come from the joined customer or concept rows, rather
            ' than the constants of the other invoice query.
            sqlSelect.Append(" c.[Identificador Concepto] as identificador, 1 as Nav, 1 as automatico, 0 as [Id Tipo Concepto],null,convert(int,c.[Delegación tramitación]) as id_delegacion, convert(int,c.[Delegación ingreso]) as id_delegacion_economica, [Pago Contado] as Pago_Contado, [Forma de pago] as Forma_Pago  ")
            ' The INNER JOIN to the customer table on [Nº Cliente] drops any concept whose
            ' customer number has no customer row.
            sqlSelect.Append("  FROM dynamicsnav..[TORTAFEN$Customer]as cli INNER JOIN ")
            sqlSelect.Append("  dynamicsnav..[TORTAFEN$TORTAFEN File Concept] AS c ON cli.No_ = c.[Nº Cliente] LEFT OUTER JOIN ")
            ' Invoice lines are LEFT JOINed on the concept id, so a concept with no line is still
            ' listed, and one with several lines appears once per line.
            sqlSelect.Append("  dynamicsnav..[TORTAFEN$Sales Invoice Line]  AS F ON c.[Id Concepto Económico] = F.[Concepto TORTAFEN Xest_] ")
            sqlSelect.Append(" WHERE c.[Id Expediente] = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sqlSelect.Append(" And c.[Id Documento] = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' sFiltro is appended unchanged and can refer to the aliases cli, c and F; an empty or
            ' Nothing value adds nothing.
            If Not sFiltro = "" Then sqlSelect.Append(" And " & sFiltro & "")
            sqlSelect.Append(" order by c.[Id Concepto Economico] ")

            ' As in the other nav query, the command belongs to the DBCentralNavision connection.
            dbCmd = Database.Item("DBCentralNavision").NewCommand(sqlSelect.ToString())
        Catch ex As Exception
            If (Not dbCmd Is Nothing) Then
                dbCmd.Dispose() : dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            sqlSelect = Nothing
        End Try
        Return dbCmd

    End Function


#End Region

End Module
