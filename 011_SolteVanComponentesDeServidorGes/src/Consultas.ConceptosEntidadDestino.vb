' Builds SQL commands for the "DBCentral" database that read economic concepts by destination
' entity, insert liquidation summaries and their concept links, and update a summary's status.
' Each method writes the SQL into a StringBuilder and turns every argument into a literal with
' QueryLiteral. It then hands the text to NewCommand and returns the command without running it,
' so the caller runs and disposes it. Two short overloads of
' dbCmdSelectConceptosEconomicosEntidadDestino fill in fixed arguments and call the
' eight-parameter overload, which treats -1 and Nothing as "no filter". Every method logs any
' exception with LogServer and throws LogSavedException in its place.
Imports System.Text
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor

Partial Public Module Consultas


#Region "Select"

    ''' <summary>
    ''' crea la consulta que devuelve conceptosEconomicos
    ''' </summary>
    ''' <param name="iIdEntidad">Integer con el Id de la entidad destino de los conceptos</param> 
    ''' <param name="bPendiente">Boolean para determinar si se consultan solo los conceptos pendientes o no</param>    
    ''' <returns>IDbCommand: consulta</returns>

    Public Function dbCmdSelectConceptosEconomicosEntidadDestino(ByVal iIdEntidad As Integer, _
                                                                ByVal bPendiente As Boolean) As IDbCommand
        Dim dbCmdSQL As IDbCommand
        Dim sbSQL As StringBuilder

        Try

            ' 1182 is only the starting capacity; the builder grows if the query gets longer, so
            ' changing the text needs no change here.
            sbSQL = New StringBuilder(1182)

            sbSQL.Append(" SELECT ")
            sbSQL.Append("  C.Id_Concepto, Id_Entidad_Emisora,Id_Entidad_Destino,  ")
            ' The person or organism name is chosen by id_tipo_entidad: type 1 gives "apellido1
            ' apellido2, Nombre" from the person row, and type 2 gives the organism name. Any
            ' other type gives NULL. With SQL Server's usual NULL handling, one NULL surname makes
            ' the whole concatenated name NULL.
            sbSQL.Append(" Emite=Case de1.id_tipo_entidad When  1 then p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre ")
            sbSQL.Append("                                  When  2 then o1.nombre")
            sbSQL.Append("        End, ")
            sbSQL.Append(" Recibe=Case de2.id_tipo_entidad When  1 then p2.apellido1+' '+p2.apellido2+', '+ p2.Nombre ")
            sbSQL.Append("                                  When  2 then o2.nombre")
            sbSQL.Append("        End, ")
            sbSQL.Append(" Importe,importe_Irpf as Irpf, Iva, T.Id_Tipo_Concepto,Fecha ,t.identificador")
            sbSQL.Append(" FROM ")

            ' Old-style comma joins: the first two tables are tied to the type and to both
            ' entities through the WHERE conditions below. de1/p1/o1 describe the issuing entity
            ' and de2/p2/o2 the receiving one.
            sbSQL.Append(" Conceptos_Economicos c, Tipos_Conceptos_Economicos T ,")
            sbSQL.Append(" datos_Entidades_personas p1, datos_entidades_organismos o1, datos_entidades_entidades de1 , ")
            sbSQL.Append(" datos_Entidades_personas p2, datos_entidades_organismos o2, datos_entidades_entidades de2  ")

            sbSQL.Append(" WHERE ")
            sbSQL.Append(" c.id_tipo_concepto= t.id_tipo_concepto ")
            sbSQL.Append(" AND c.id_entidad_emisora = de1.id_entidad ")
            ' *= is the legacy left outer join operator. A concept whose entity has no person or
            ' no organism row is still returned, with NULLs in those columns, and the CASE above
            ' picks whichever side exists.
            sbSQL.Append(" AND de1.id_entidad*=p1.id_entidad ")
            sbSQL.Append(" AND de1.id_entidad*=o1.id_entidad ")
            sbSQL.Append(" AND c.id_entidad_destino = de2.id_entidad ")
            sbSQL.Append(" AND de2.id_entidad*=p2.id_entidad ")
            sbSQL.Append(" AND de2.id_entidad*=o2.id_entidad ")


            sbSQL.Append(" AND ")
            ' The destination entity is the only required filter. Id_Entidad_destino is
            ' unqualified and resolves to the concepts table.
            sbSQL.Append(" Id_Entidad_destino= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            ' When bPendiente is True, only concepts with estatus_concepto 'A' are returned. When
            ' it is False, every status is returned.
            If bPendiente Then
                sbSQL.Append(" AND c.estatus_concepto = 'A'")
            End If
            ' Recibe is the CASE alias from the SELECT list, which SQL Server accepts in ORDER BY.
            sbSQL.Append(" order by Recibe")

            ' The command belongs to the caller from here on; nothing in this method runs or
            ' disposes it on the success path.
            dbCmdSQL = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
            Return dbCmdSQL

        Catch eExc As Exception
            If Not dbCmdSQL Is Nothing Then
                dbCmdSQL.Dispose()
                dbCmdSQL = Nothing
            End If
            LogServer.SaveErrorInLogFile(eExc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' crea la consulta que devuelve conceptosEconomicos pendientes, visados de una delegacion y de una entidad encargante, y de un estado de 
    ''' visado concreto 
    ''' </summary>
    ''' <param name="iIdEntidad">Integer con el Id de la entidad encargante </param>
    ''' <param name="iIdDelegacion">Integer con el Id de la entidad Delegacion</param>
    ''' <param name="sStatus">string con el estado del tipo de concepto Visado </param>
    ''' <returns>IDbCommand: consulta</returns>

    Public Function dbCmdSelectConceptosEconomicosEntidadDestinoLiquidacionAutomatica(ByVal iIdEntidad As Integer, _
                                                                ByVal iIdDelegacion As Integer, _
                                                                ByVal sStatus As String, _
                                                                ByVal dtFechaInicial As Date, _
                                                                ByVal dtFechaFinal As Date) As IDbCommand
        Dim dbCmdSQL As IDbCommand
        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(1182)

            sbSQL.Append(" SELECT ")
            sbSQL.Append("  C.Id_Concepto, Id_Entidad_Emisora,Id_Entidad_Destino,  ")
            ' COALESCE uses the person name whenever the concatenation is not NULL, with no
            ' entity-type check. For example, a person with both surnames and a name gives "A1 A2,
            ' N". If apellido2 is NULL the whole concatenation is NULL, so the organism name is
            ' used, or NULL if there is none.
            sbSQL.Append(" coalesce(p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre,o1.nombre) as Emite, ")
            sbSQL.Append(" coalesce(p2.apellido1+' '+p2.apellido2+', '+ p2.Nombre,o2.nombre) as Recibe, ")
            sbSQL.Append(" c.Descripcion,Importe,Importe_Irpf as Irpf, Iva, Fecha ,Estatus_Concepto as Estatus,T.Id_Tipo_Concepto,T.identificador, v.id_Expediente,v.id_Documento")
            ' ANSI joins: the type and both entities are required, while the visado row and the
            ' person and organism rows are optional LEFT joins.
            sbSQL.Append(" FROM Conceptos_Economicos c INNER JOIN ")
            sbSQL.Append(" Tipos_Conceptos_Economicos T ON c.Id_Tipo_Concepto = T.id_Tipo_Concepto INNER JOIN ")
            sbSQL.Append(" DATOS_ENTIDADES_Entidades de1 ON c.Id_Entidad_Emisora = de1.Id_Entidad INNER JOIN ")
            sbSQL.Append(" DATOS_ENTIDADES_Entidades de2 ON c.Id_Entidad_Destino = de2.Id_Entidad LEFT OUTER JOIN ")
            ' v is LEFT joined, but the IN test below needs a non-NULL expediente/documento pair.
            ' A concept with no visado row therefore turns the pair into NULL and is dropped, so
            ' in effect only visado concepts survive.
            sbSQL.Append(" Conceptos_Economicos_Visado v ON c.id_Concepto = v.Id_Concepto LEFT OUTER JOIN ")
            sbSQL.Append(" DATOS_ENTIDADES_Personas p1 ON de1.Id_Entidad = p1.Id_Entidad LEFT OUTER JOIN ")
            sbSQL.Append(" DATOS_ENTIDADES_Organismos o1 ON de1.Id_Entidad = o1.Id_Entidad LEFT OUTER JOIN ")
            sbSQL.Append(" DATOS_ENTIDADES_Personas p2 ON de2.Id_Entidad = p2.Id_Entidad LEFT OUTER JOIN ")
            sbSQL.Append(" DATOS_ENTIDADES_Organismos o2 ON de2.Id_Entidad = o2.Id_Entidad ")

            ' The outer filters on entity, status and delegation are repeated inside the subquery,
            ' so both levels narrow to the same set of concepts.
            sbSQL.Append(" WHERE id_Entidad_destino= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sbSQL.Append(" AND c.estatus_concepto= " & Database.Item("DBCentral").QueryLiteral.FromString(sStatus))
            sbSQL.Append(" AND c.id_Delegacion= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            ' Expediente and documento are joined into one text key with a comma so a pair can be
            ' tested with IN. For example, 125 and 7 give '125,7'. The comma keeps (12,57) and
            ' (125,7) apart, which plain concatenation would merge into '12557'.
            sbSQL.Append(" AND convert(varchar,v.id_expediente)+','+convert(varchar,v.id_documento) ")
            sbSQL.Append(" IN ( ")
            ' Inside the subquery the aliases v and c refer to the subquery's own tables, not to
            ' the outer ones, so this builds the list of qualifying pairs on its own.
            sbSQL.Append(" SELECT convert(varchar,v.id_expediente)+','+convert(varchar,v.id_documento)")
            sbSQL.Append(" FROM ARQ_Colegiados INNER JOIN ")
            sbSQL.Append("  Documentos_Colegiados d ON ARQ_Colegiados.Id_Colegiado = d.Id_Colegiado INNER JOIN ")
            ' Nested join: v, c and t are joined first. The trailing ON on the next line then
            ' links that group to ARQ_Colegiados and Documentos_Colegiados, by destination entity
            ' and by the same expediente and documento.
            sbSQL.Append(" Conceptos_Economicos_Visado v INNER JOIN ")
            sbSQL.Append(" Conceptos_Economicos c ON v.Id_Concepto = c.id_Concepto INNER JOIN ")
            sbSQL.Append(" Tipos_Conceptos_Economicos t ON c.Id_Tipo_Concepto = t.id_Tipo_Concepto ON ARQ_Colegiados.Id_Entidad = c.Id_Entidad_Destino AND ")
            sbSQL.Append(" d.Id_Expediente = v.Id_Expediente And d.Id_Documento = v.Id_Documento ")
            ' A document pair qualifies when at least one of its concepts passes all of these
            ' conditions. The outer query then returns every concept of that pair that matches
            ' entity, status and delegation, including concepts of other types and outside the
            ' dates.
            sbSQL.Append(" WHERE id_Entidad_destino = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sbSQL.Append(" AND c.estatus_concepto= " & Database.Item("DBCentral").QueryLiteral.FromString(sStatus))
            sbSQL.Append(" AND c.id_Delegacion= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            ' The type identifier is fixed at 10 and goes through QueryLiteral like the other
            ' values; only concepts of that type make a pair qualify.
            sbSQL.Append(" and t.identificador=" & Database.Item("DBCentral").QueryLiteral.FromNumber(10))
            ' Both date bounds are inclusive, so a concept dated exactly dtFechaFinal is still
            ' counted.
            sbSQL.Append(" AND c.fecha>= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
            sbSQL.Append(" AND c.fecha<= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
            ' id_canal IS NULL is tested on its own because NULL <> 4 is unknown and would
            ' otherwise drop documents that have no channel.
            sbSQL.Append(" AND ( d.id_canal<>" & Database.Item("DBCentral").QueryLiteral.FromNumber(4) & " or d.id_canal is null) ")
            sbSQL.Append("  ) ")
            ' Sorting by expediente and then documento puts all concepts of one visado document
            ' next to each other.
            sbSQL.Append(" order by id_Expediente,id_documento")

            dbCmdSQL = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
            Return dbCmdSQL

        Catch eExc As Exception
            If Not dbCmdSQL Is Nothing Then
                dbCmdSQL.Dispose()
                dbCmdSQL = Nothing
            End If
            LogServer.SaveErrorInLogFile(eExc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' crea la consulta que devuelve conceptosEconomicos de una delegacion y de una entidad 
    ''' encargante, y de un estado
    ''' </summary>
    ''' <param name="iIdEntidad">Integer con el Id de la entidad encargante </param>
    ''' <param name="iIdDelegacion">Integer con el Id de la entidad Delegacion</param>
    ''' <param name="sEstatus">string con el estado del tipo de concepto </param>
    ''' <returns>IDbCommand: consulta</returns>

    Public Function dbCmdSelectConceptosEconomicosEntidadDestino(ByVal iIdEntidad As Integer, _
                                                                 ByVal iIdDelegacion As Integer, _
                                                                 ByVal sEStatus As String) As IDbCommand
        Try
            ' Both dates are passed as Nothing, so no date filter is added. Channel 4 is applied,
            ' and expediente and documento of -1 leave the pair filter out. The delegation is
            ' filtered only when it is greater than zero.
            Return dbCmdSelectConceptosEconomicosEntidadDestino(iIdEntidad, Nothing, Nothing, iIdDelegacion, sEStatus, 4, -1, -1)
        Catch eExc As Exception
            LogServer.SaveErrorInLogFile(eExc)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' crea la consulta que devuelve conceptosEconomicos
    ''' </summary>
    ''' <param name="iIdEntidad">Integer con el Id de la entidad encargante </param>
    ''' <param name="dtFechaInicial">Date con la fecha inicial del rango</param>
    ''' <param name="dtFechaFinal">Date con la fecha final del rango</param>
    ''' <param name="iIdDelegacion">Integer:Colegio </param>
    ''' <param name="sEstatus">string</param>
    ''' <param name="iIdCanal">Integer:Identificador del canal 4:Ventanilla, 8:Web</param>
    ''' <param name="iIdExpediente">Integer con el identificador del expediente para filtrar los conceptos visados</param>
    ''' <param name="iIdDocumento">Integer con el identificador del documento visado para filtrar los conceptos visados</param>       
    ''' <returns>IDbCommand: consulta</returns>

    Public Function dbCmdSelectConceptosEconomicosEntidadDestino(ByVal iIdEntidad As Integer, _
                                                                 ByVal dtFechaInicial As Object, _
                                                                 ByVal dtFechaFinal As Object, _
                                                                 ByVal iIdDelegacion As Integer, _
                                                                 ByVal sEstatus As String, _
                                                                 ByVal iIdCanal As Integer, _
                                                                 ByVal iIdExpediente As Integer, _
                                                                 ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCmdSQL As IDbCommand
        Dim sbSQL As StringBuilder

        Try


            sbSQL = New StringBuilder(1182)

            sbSQL.Append(" SELECT ")
            sbSQL.Append("  C.Id_Concepto, Id_Entidad_Emisora,Id_Entidad_Destino,  ")
            sbSQL.Append(" coalesce(p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre,o1.nombre) as Emite, ")
            sbSQL.Append(" coalesce(p2.apellido1+' '+p2.apellido2+', '+ p2.Nombre,o2.nombre) as Recibe, ")
            ' CONVERT to decimal(12,2) rounds amounts to two decimals on the server; for example,
            ' 12.345 becomes 12.35. id_canal and resena come from the matched colegiado document.
            sbSQL.Append(" c.Descripcion,CONVERT(decimal(12,2),Importe) as Importe,CONVERT(decimal(12,2),Importe_Irpf) as Irpf, CONVERT(decimal(12,2),Iva) as Iva, Fecha ,Estatus_Concepto as Estatus,T.Id_Tipo_Concepto,T.identificador, v.id_Expediente,v.id_Documento, documentos_colegiados.id_canal,Documentos_Colegiados.resena")
            ' The FROM clause is written inside out. The inner core joins c, T, de2, de1,
            ' ARQ_Colegiados (on the destination entity), Documentos_Colegiados (on the colegiado)
            ' and v (on documento, expediente and concept). The trailing ON clauses on the last
            ' line attach p1 and o1 to de1 through RIGHT OUTER JOINs, so the issuer's name tables
            ' are optional. The core is not optional.
            sbSQL.Append(" FROM         DATOS_ENTIDADES_Organismos o1 RIGHT OUTER JOIN ")
            sbSQL.Append(" DATOS_ENTIDADES_Personas p1 RIGHT OUTER JOIN ")
            sbSQL.Append(" Conceptos_Economicos_Visado v INNER JOIN ")
            sbSQL.Append(" ARQ_Colegiados INNER JOIN ")
            sbSQL.Append(" Conceptos_Economicos c INNER JOIN ")
            sbSQL.Append(" Tipos_Conceptos_Economicos T ON c.Id_Tipo_Concepto = T.id_Tipo_Concepto INNER JOIN ")
            sbSQL.Append(" DATOS_ENTIDADES_Entidades de2 ON c.Id_Entidad_Destino = de2.Id_Entidad INNER JOIN ")
            sbSQL.Append(" DATOS_ENTIDADES_Entidades de1 ON c.Id_Entidad_Emisora = de1.Id_Entidad ON ARQ_Colegiados.Id_Entidad = de2.Id_Entidad INNER JOIN ")
            ' Because v, the colegiado and the document are inner joined, only concepts with a
            ' visado row for a document of a colegiado whose entity is the destination are
            ' returned.
            sbSQL.Append(" Documentos_Colegiados ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado ON  ")
            sbSQL.Append(" v.Id_Documento = Documentos_Colegiados.Id_Documento AND v.Id_Expediente = Documentos_Colegiados.Id_Expediente AND  ")
            sbSQL.Append(" v.Id_Concepto = c.id_Concepto LEFT OUTER JOIN ")
            sbSQL.Append(" DATOS_ENTIDADES_Personas p2 ON de2.Id_Entidad = p2.Id_Entidad LEFT OUTER JOIN ")
            sbSQL.Append(" DATOS_ENTIDADES_Organismos o2 ON de2.Id_Entidad = o2.Id_Entidad ON p1.Id_Entidad = de1.Id_Entidad ON o1.Id_Entidad = de1.Id_Entidad ")

            sbSQL.Append(" WHERE id_Entidad_destino= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sbSQL.Append(" AND c.estatus_concepto= " & Database.Item("DBCentral").QueryLiteral.FromString(sEstatus))
            ' The constant 6 is concatenated straight into the text, so type identifier 6 is
            ' always excluded whatever the arguments are.
            sbSQL.Append(" AND t.identificador<> " & 6 & "")

            ' Object.Equals(x, Nothing) is True only for a null reference. A boxed Date, even its
            ' default value, always adds the filter. The Date overload below therefore always
            ' filters by date, and only callers passing Nothing skip it.
            If Not Object.Equals(dtFechaInicial, Nothing) Then
                ' CDate turns the Object argument back into a Date; a value that cannot be
                ' converted throws and is logged by the Catch below.
                sbSQL.Append(" AND c.Fecha>= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(dtFechaInicial)))
            End If
            If Not Object.Equals(dtFechaFinal, Nothing) Then
                sbSQL.Append(" AND c.Fecha<= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(dtFechaFinal)))
            End If

            ' Any value of zero or less leaves the delegation unfiltered. The domiciliados
            ' overload passes -1 for that reason.
            If iIdDelegacion > 0 Then
                sbSQL.Append(" AND c.id_Delegacion= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            End If

            ' -1 means any channel. Any other value, including 0, adds an equality test on the
            ' document's channel.
            If iIdCanal <> -1 Then
                sbSQL.Append(" AND documentos_colegiados.id_canal=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCanal))
            End If

            ' Not binds more loosely than =, so this reads (iIdExpediente <> -1) And (iIdDocumento
            ' <> -1). The pair is filtered only when both are given. For example, (125, -1) adds
            ' neither condition.
            If Not iIdExpediente = -1 And Not iIdDocumento = -1 Then
                sbSQL.Append(" AND v.id_expediente= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
                sbSQL.Append(" AND v.id_documento= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            End If

            sbSQL.Append(" order by v.id_Expediente,v.id_documento")



            dbCmdSQL = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
            Return dbCmdSQL

        Catch eExc As Exception
            If Not dbCmdSQL Is Nothing Then
                dbCmdSQL.Dispose()
                dbCmdSQL = Nothing
            End If
            LogServer.SaveErrorInLogFile(eExc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' crea la consulta que devuelve conceptosEconomicos
    ''' </summary>
    ''' <param name="iIdEntidad">Integer con el Id de la entidad encargante </param>
    ''' <param name="dtFechaInicial">Date con la fecha inicial del rango</param>
    ''' <param name="dtFechaFinal">Date con la fecha final del rango</param>
    ''' <param name="sEstatus">string</param>
    ''' <param name="bDomiciliados">Boolean. Indica si se tienen que seleccionar solo los de domiciliados o no.</param>       
    ''' <returns>IDbCommand: consulta</returns>

    Public Function dbCmdSelectConceptosEconomicosEntidadDestino(ByVal iIdEntidad As Integer, _
                                                                 ByVal dtFechaInicial As Date, _
                                                                 ByVal dtFechaFinal As Date, _
                                                                 ByVal sEstatus As String, _
                                                                 ByVal bDomiciliados As Boolean) As IDbCommand
        Try
            ' When bDomiciliados is True the channel 4 filter is used; when it is False, -1 means
            ' any channel. Delegation, expediente and documento get -1, so none of them is
            ' filtered, and the boxed dates are always applied.
            Return dbCmdSelectConceptosEconomicosEntidadDestino(iIdEntidad, dtFechaInicial, dtFechaFinal, -1, sEstatus, If(bDomiciliados, 4, -1), -1, -1)
        Catch eExc As Exception
            LogServer.SaveErrorInLogFile(eExc)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' crea la consulta que devuelve entidadesDestinoConceptosEconomicos
    ''' </summary>  
    ''' <param name="dtFechaInicial">Date con la fecha inicial del rango</param>
    ''' <param name="dtFechaFinal">Date con la fecha final del rango</param>        
    ''' <param name="bEmiteTORTAFEN">Boolean que indica si se filtra por entidad emisora</param>        
    ''' <param name="bPendiente">Boolean que indica si se filtra por estatus pendiente</param>        
    ''' <returns>IDbCommand: consulta</returns>

    Public Function dbCmdSelectEntidadesDestinoConceptosEconomicos(ByVal dtFechaInicial As Date, _
                                                                   ByVal dtFechaFinal As Date, _
                                                                   ByVal bEmiteTORTAFEN As Boolean, _
                                                                   ByVal bPendiente As Boolean) As IDbCommand

        Dim dbCmdSQL As IDbCommand
        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(282)

            sbSQL.Append(" SELECT ")
            sbSQL.Append("  C.Id_Concepto, Id_Entidad_Emisora,Id_Entidad_Destino,  ")
            sbSQL.Append(" T.Id_Tipo_Concepto,Fecha ,t.identificador,Estatus_Concepto as Estatus")
            sbSQL.Append(" FROM ")

            ' Comma join with the type table. No entity tables are joined, so only ids are
            ' returned and no names.
            sbSQL.Append(" Conceptos_Economicos c, Tipos_Conceptos_Economicos T ")

            sbSQL.Append(" WHERE ")
            sbSQL.Append(" c.id_tipo_concepto= t.id_tipo_concepto ")
            ' When bPendiente is True, only status 'A' rows are kept. 'A' is written inline, while
            ' the overload below builds the same test through QueryLiteral.
            If bPendiente Then
                sbSQL.Append(" AND c.estatus_concepto= 'A'")
            End If


            ' When bEmiteTORTAFEN is True, only concepts whose issuing entity id is 0 are kept.
            If bEmiteTORTAFEN Then
                sbSQL.Append(" AND id_entidad_Emisora= 0 ")
            End If

            ' Unlike the date filters of the eight-parameter overload, both bounds here are always
            ' applied, and both are inclusive.
            sbSQL.Append(" AND Fecha>= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
            sbSQL.Append(" AND Fecha<= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))

            ' Sorting by destination puts all concepts of one destination entity next to each
            ' other in the result.
            sbSQL.Append(" order by id_entidad_destino")

            dbCmdSQL = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
            Return dbCmdSQL

        Catch eExc As Exception
            If Not dbCmdSQL Is Nothing Then
                dbCmdSQL.Dispose()
                dbCmdSQL = Nothing
            End If
            LogServer.SaveErrorInLogFile(eExc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same query as the overload above plus a delegation condition. c.Id_Tipo_Concepto is selected
    ''' instead of T.Id_Tipo_Concepto, which is the same value because of the join.
    ''' </summary>
    Public Function dbCmdSelectEntidadesDestinoConceptosEconomicos(ByVal dtFechaInicial As Date, _
                                                                   ByVal dtFechaFinal As Date, _
                                                                   ByVal iIdDelegacion As Integer, _
                                                                   ByVal bEmiteTORTAFEN As Boolean, _
                                                                   ByVal bPendiente As Boolean) As IDbCommand

        Dim dbCmdSQL As IDbCommand
        Dim sbSQL As StringBuilder

        Try


            sbSQL = New StringBuilder(382)

            sbSQL.Append(" SELECT ")
            sbSQL.Append("  C.Id_Concepto, Id_Entidad_Emisora,Id_Entidad_Destino,  ")
            sbSQL.Append(" c.Id_Tipo_Concepto,Fecha ,t.identificador,Estatus_Concepto as Estatus")
            sbSQL.Append(" FROM ")

            sbSQL.Append(" Conceptos_Economicos c, Tipos_Conceptos_Economicos T ")

            sbSQL.Append(" WHERE ")
            sbSQL.Append(" c.id_tipo_concepto= t.id_tipo_concepto ")

            If bPendiente Then
                sbSQL.Append(" AND c.estatus_concepto= " & Database.Item("DBCentral").QueryLiteral.FromString("A"))
            End If

            If bEmiteTORTAFEN Then
                sbSQL.Append(" AND id_entidad_Emisora= " & Database.Item("DBCentral").QueryLiteral.FromNumber(0))
            End If

            sbSQL.Append(" AND Fecha>= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
            sbSQL.Append(" AND Fecha<= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
            ' The delegation condition is always added, with no sentinel check, so passing 0 or -1
            ' matches only concepts stored with that delegation value.
            sbSQL.Append(" AND c.id_Delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            sbSQL.Append(" order by id_entidad_destino")

            dbCmdSQL = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
            Return dbCmdSQL

        Catch eExc As Exception
            If Not dbCmdSQL Is Nothing Then
                dbCmdSQL.Dispose()
                dbCmdSQL = Nothing
            End If
            LogServer.SaveErrorInLogFile(eExc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

    End Function

#End Region

#Region "Insert"
    ''' <summary>
    ''' crea la consulta que Inserta un ResumenEconomico
    ''' </summary>
    ''' <param name="iIdResumen">Integer con el Id del resumen</param> 
    ''' <param name="iIdDelegacion">Integer con el identificador de la delegacion</param>
    ''' <param name="dtFecha">Date con la fecha del resumen</param>
    ''' <param name="idStatus">Identificador del status</param>
    ''' <param name="dImporte">Importe a liquidar</param>
    ''' <param name="sResumenEstatus">string con el estatus del resumen</param>
    ''' <param name="iIdCanal">Integer con el identificador del canal: domiciliado o no</param>
    ''' <param name="sUsuario">Usuario que realiza la accion</param>
    ''' <returns>IDbCommand: consulta</returns>

    Public Function dbCmdInsertResumenEconomico(ByVal iIdResumen As Integer, _
                                                ByVal iIdDelegacion As Integer, _
                                                ByVal dtFecha As Date, _
                                                ByVal idStatus As Integer, _
                                                ByVal dImporte As Double, _
                                                ByVal sResumenEstatus As String, _
                                                ByVal iIdCanal As Integer, _
                                                ByVal sUsuario As String) As IDbCommand
        Dim dbCmdSQL As IDbCommand
        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(357)

            ' The column list and the VALUES below must stay in the same order, since values are
            ' matched by position. id_resumen comes from the caller; nothing here generates it.
            sbSQL.Append("INSERT INTO resumenes_economicos ")
            sbSQL.Append("( id_resumen , id_Delegacion,Fecha , id_Estatus , Importe, Estatus_Resumen,id_canal, ")
            sbSQL.Append(" ultima_modificacion_fecha ,ultima_modificacion_usuario )")

            sbSQL.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(idStatus))
            ' The amount is a Double and is written through FromNumber, so the stored literal is
            ' however QueryLiteral formats that Double.
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(dImporte))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sResumenEstatus))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCanal))
            ' Now is read when the command text is built, not when it runs. A command run later
            ' still carries the earlier local time as its modification date.
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

            dbCmdSQL = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
            Return dbCmdSQL

        Catch eExc As Exception
            If Not dbCmdSQL Is Nothing Then
                dbCmdSQL.Dispose()
                dbCmdSQL = Nothing
            End If
            LogServer.SaveErrorInLogFile(eExc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' crea la consulta que Inserta un ResumenConcepto
    ''' </summary>
    ''' <param name="iIdResumen">Integer con el Id del resumen</param> 
    ''' <param name="iIdConcepto">Integer con el identificador del concepto</param>
    ''' <param name="sUsuario">Usuario que realiza la accion</param>
    ''' <returns>IDbCommand: consulta</returns>

    Public Function dbCmdInsertResumenConceptoEconomico(ByVal iIdResumen As Integer, _
                                                ByVal iIdConcepto As Integer, _
                                                ByVal sUsuario As String) As IDbCommand
        Dim dbCmdSQL As IDbCommand
        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(300)

            ' Inserts one link row between a summary and a concept. Both ids are given by the
            ' caller, so linking several concepts means building one command for each concept with
            ' the same iIdResumen.
            sbSQL.Append("INSERT INTO resumenes_conceptos_economicos ")
            sbSQL.Append("( id_resumen , id_concepto,  ")
            sbSQL.Append(" ultima_modificacion_fecha ,ultima_modificacion_usuario )")

            ' Nothing here checks that the summary or the concept exists; any rule of that kind is
            ' left to the database when the command runs.
            sbSQL.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConcepto))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

            dbCmdSQL = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
            Return dbCmdSQL

        Catch eExc As Exception
            If Not dbCmdSQL Is Nothing Then
                dbCmdSQL.Dispose()
                dbCmdSQL = Nothing
            End If
            LogServer.SaveErrorInLogFile(eExc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' crea la consulta que Inserta la liquidacion Externa
    ''' </summary>
    ''' <param name="iIdResumenExterno">Integer.Identificador de la liquidacion externa</param> 
    ''' <param name="sResumenNum">string.numero de la liquidacion.Almacena El id del resumen externo</param>
    ''' <param name="iIdEntidadColegiado">Integer.Identificador de la entidad colegiado</param>
    ''' <param name="iIdEntidadEncargante">Double.Identificador de la entidad encargante</param>
    ''' <param name="sUsuario">Usuario que realiza la accion</param>
    ''' <returns>IDbCommand: consulta</returns>

    Public Function dbCmdInsertResumenEconomicoExterno(ByVal iIdResumenExterno As Integer, _
                                                ByVal sResumenNum As String, _
                                                 ByVal iIdEntidadColegiado As Integer, _
                                               ByVal iIdEntidadEncargante As Double, _
                                                ByVal sUsuario As String) As IDbCommand
        Dim dbCmdSQL As IDbCommand
        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(357)

            ' Records an external liquidation for a colegiado entity and an encargante entity.
            ' resumen_num is stored as text through FromString.
            sbSQL.Append("INSERT INTO resumenes_Externos ")
            sbSQL.Append("( id_resumen_Externo, resumen_num , id_entidad_colegiado, id_entidad_encargante, ")
            sbSQL.Append(" ultima_modificacion_fecha ,ultima_modificacion_usuario )")

            sbSQL.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumenExterno))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sResumenNum))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadColegiado))
            ' iIdEntidadEncargante is a Double and is written as a numeric literal like the
            ' integer ids.
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadEncargante))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

            dbCmdSQL = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
            Return dbCmdSQL

        Catch eExc As Exception
            If Not dbCmdSQL Is Nothing Then
                dbCmdSQL.Dispose()
                dbCmdSQL = Nothing
            End If
            LogServer.SaveErrorInLogFile(eExc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' crea la consulta que Inserta la liquidacion TORTAFEN
    ''' </summary>
    ''' <param name="iIdResumenTORTAFEN">Integer.Identificador de la liquidacion TORTAFEN</param> 
    ''' <param name="sLiquidacionNum">string.numero de la liquidacion.Almacena El id del resumen TORTAFEN</param>
    ''' <param name="iIdEntidadColegiado">Integer.Identificador de la entidad colegiado</param>              
    ''' <param name="sUsuario">Usuario que realiza la accion</param>
    ''' <returns>IDbCommand: consulta</returns>

    Public Function dbCmdInsertResumenEconomicoTORTAFEN(ByVal iIdResumenTORTAFEN As Integer, _
                                                ByVal sLiquidacionNum As String, _
                                                 ByVal iIdEntidadColegiado As Integer, _
                                                ByVal sUsuario As String) As IDbCommand
        Dim dbCmdSQL As IDbCommand
        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(357)

            ' Same pattern as the external insert, but with no encargante column: only the
            ' liquidation number and the colegiado entity are stored.
            sbSQL.Append("INSERT INTO resumenes_tortafen_liquidaciones ")
            sbSQL.Append("( id_resumen_tortafen, liquidacion_num , id_Entidad_Colegiado, ")
            sbSQL.Append(" ultima_modificacion_fecha ,ultima_modificacion_usuario )")

            ' The summary id is supplied by the caller, as in the other inserts.
            sbSQL.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumenTORTAFEN))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sLiquidacionNum))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadColegiado))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

            dbCmdSQL = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
            Return dbCmdSQL

        Catch eExc As Exception
            If Not dbCmdSQL Is Nothing Then
                dbCmdSQL.Dispose()
                dbCmdSQL = Nothing
            End If
            LogServer.SaveErrorInLogFile(eExc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

    End Function

#End Region

#Region "Update"
    ''' <summary>
    ''' crea la consulta que actualiza el EstatusResumen
    ''' </summary>
    ''' <param name="iIdResumen">Integer con el Id del resumen</param> 
    ''' <param name="sResumenEstatus">string con el estatus del resumen</param>
    ''' <returns>IDbCommand: consulta</returns>

    Public Function dbCmdUpdateResumenEconomicoEstatus(ByVal iIdResumen As Integer, _
                                                ByVal sResumenEstatus As String, _
                                                ByVal sUsuario As String) As IDbCommand
        Dim dbCmdSQL As IDbCommand
        Dim sbSQL As StringBuilder

        Try


            sbSQL = New StringBuilder(221)

            ' Changes only the status and the two audit columns; amount, date and channel keep the
            ' values from the insert.
            sbSQL.Append("UPDATE resumenes_economicos SET ")
            sbSQL.Append(" estatus_resumen = " & Database.Item("DBCentral").QueryLiteral.FromString(sResumenEstatus))
            ' As in the inserts, the modification date is the local time when the command was
            ' built.
            sbSQL.Append(",ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sbSQL.Append(",ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            ' Matches at most the rows with that Id_Resumen. If none exists the update affects
            ' zero rows, and nothing here reports that, since the command is only built and not
            ' run.
            sbSQL.Append("  WHERE Id_Resumen= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))

            dbCmdSQL = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

            Return dbCmdSQL

        Catch eExc As Exception
            If Not dbCmdSQL Is Nothing Then
                dbCmdSQL.Dispose()
                dbCmdSQL = Nothing
            End If
            LogServer.SaveErrorInLogFile(eExc)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

    End Function

#End Region

End Module
