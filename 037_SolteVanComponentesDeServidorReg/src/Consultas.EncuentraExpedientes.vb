' Builds SQL Server query text for searching expedientes, their documents and the notices sent
' about them in the "DBCentral" database, and returns an IDbCommand that has not been run. Each
' public function follows the same path. A StringBuilder gets a fixed SELECT with its joins, and
' optional AND conditions are appended only when their argument carries a value. Every value goes
' through the database's QueryLiteral formatter instead of being pasted in raw, and NewCommand
' wraps the finished text. On failure, any command already created is disposed, the error is
' written to the server log, and LogSavedException is raised. The document-detail query returns
' id_objeto_unico_avisable, the same key the notice-history query matches histo_avisos against.
Imports System.Text
Imports Generic.Databases


Imports Generic.Fechas
Imports Generic.ServiceComponents
Imports Generic.Log.Server
Imports Generic.Log
Imports Generic.System
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad


Partial Public Module Consultas
    ''' <summary>
    '''Realiza select de expediente segun parametros
    ''' </summary>
    ''' <param name='iIdIdioma'>Identificador del idioma en el que se desean
    ''' recuperar los datos de los tipos de documentos. 1: Castellano.
    '''                                                 2: Catalán</param>
    ''' <returns>Objeto que implementa el interface IDbCommand con la orden textual necesaria
    ''' para recuperar la info</returns>
    Public Function dbCmdEncuentraExpedientesDeColegiado(ByVal iCodigoColegiado As Integer, _
                                            ByVal ScodigoExpediente As String, ByVal iIdIdioma As Integer, ByVal stiposituacion As String, _
                                             ByVal ssituacion As String, ByVal imunicipio As Number, ByVal itipotrabajo As Number, _
                                             ByVal iclaseencargo As Number, ByVal iestado As Number, ByVal stipotitulo As String, _
                                             ByVal stitulo As String, ByVal stiponombrepromotor As String, _
                                             ByVal snombrepromotor As String, ByVal stiponifpromotor As String, ByVal snifpromotor As String, _
                                             ByVal sentrefechaentrada As String, ByVal syfechaentrada As String, _
                                             ByVal inumreg As Integer) As IDbCommand
        ' Returns expedientes linked to a colegiado through Documentos_Colegiados, with the
        ' municipality name in the requested language. The newest entry date comes first.
        Dim query As StringBuilder
        Dim cmd As IDbCommand
        Try
            query = New StringBuilder(1805)

            ' DISTINCT matters because the promoter, address and colegiado joins can repeat an
            ' expediente. No column from encargantes, dee, dep or deo is selected, so rows that
            ' differ only by promoter collapse into one. Style 103 gives dd/mm/yyyy text for
            ' display, while fechen keeps a real datetime.
            query.Append("SELECT DISTINCT ex.id_expediente as id_expediente,ex.expediente_codigo as codigo , ex.titulo as titulo , convert(varchar,ex.fecha_entrada,103) as fecha_entrada , ")
            query.Append("CONVERT(datetime, ex.fecha_entrada) as fechen, EX.ID_ESTATUS, dc.id_colegiado as Id_Colegiado ")
            query.Append(", agi.nombre, ex.id_trabajo as id_trabajo, dd.Id_Domicilio ")

            query.Append("FROM expedientes ex ")
            query.Append("INNER JOIN Documentos_Colegiados dc ON ex.Id_Expediente = dc.Id_Expediente ")
            query.Append("INNER JOIN datos_objetos_domicilios dod ON ex.id_expediente = dod.id_objeto_con_domicilio ")
            query.Append("INNER JOIN documentos_encargantes de ON ex.id_expediente = de.id_expediente ")
            query.Append("INNER JOIN encargantes ON de.id_encargante = encargantes.id_encargante ")
            query.Append("INNER JOIN datos_entidades_entidades dee ON encargantes.id_encargante ")
            query.Append("= dee.id_entidad ")
            query.Append("INNER JOIN datos_domicilios dd ON dod.id_domicilio = dd.id_domicilio ")
            query.Append("INNER JOIN tipos_areas_geograficas ag ON dd.id_municipio = ag.id_area ")
            query.Append("INNER JOIN tipos_areas_geograficas_idiomas agi ON ag.id_area = agi.id_area ")
            ' The two left joins let the promoter be either a person or an organism without
            ' dropping the expediente. The inner joins above drop any expediente that lacks an
            ' address, a municipality or a promoter.
            query.Append("LEFT OUTER JOIN datos_entidades_organismos deo ON dee.id_entidad = deo.id_entidad ")
            query.Append("LEFT OUTER JOIN datos_entidades_personas dep ON dee.id_entidad = dep.id_entidad ")
            ' The language filter is always applied. Because agi is an inner join, an expediente
            ' whose municipality has no name row in iIdIdioma does not appear at all.
            query.Append("WHERE agi.id_idioma = ")
            query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(iIdIdioma))


            ' Trim turns the Integer into text, which is never empty, so this condition is
            ' appended on every call. Passing 0 limits the results to colegiado 0; it does not
            ' mean "any colegiado".
            If Trim(iCodigoColegiado) <> "" Then
                query.Append(" AND dc.id_colegiado = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(iCodigoColegiado))
            End If
            If Trim(ScodigoExpediente) <> "" Then
                query.Append(" AND ex.expediente_codigo = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(ScodigoExpediente))
            End If

            ' The municipality uses -99 as its cutoff, while the next three Number filters use -1.
            ' A caller must pass -99 to leave the municipality open and -1 to leave work type,
            ' encargo class or status open.
            If Database.Item("DBCentral").QueryLiteral.fromNumber(imunicipio) > -99 Then
                query.Append(" AND agi.id_area = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(imunicipio))
            End If

            If Database.Item("DBCentral").QueryLiteral.fromNumber(itipotrabajo) > -1 Then
                query.Append(" AND ex.id_trabajo = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(itipotrabajo))
            End If

            If Database.Item("DBCentral").QueryLiteral.fromNumber(iclaseencargo) > -1 Then
                query.Append(" AND ex.id_clase_encargo = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(iclaseencargo))
            End If

            If Database.Item("DBCentral").QueryLiteral.fromNumber(iestado) > -1 Then
                query.Append(" AND ex.id_estatus = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(iestado))
            End If

            ' stiposituacion is matched against the street column dd.calle, and stipotitulo below
            ' against the whole expediente title. Both are exact equality, not partial matches.
            If Trim(stiposituacion) <> "" Then
                query.Append(" AND dd.calle =")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(stiposituacion))
            End If

            If Trim(stipotitulo) <> "" Then
                query.Append(" AND ex.titulo= ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(stipotitulo))
            End If

            ' In SQL Server, + concatenation yields NULL when any part is NULL, so COALESCE falls
            ' back to the organism name whenever the person row is missing or lacks a surname. A
            ' person stored as "Ana", "Ruiz", "Gil" matches only the text "Ana Ruiz Gil" with
            ' single spaces.
            If Trim(stiponombrepromotor) <> "" Then
                query.Append(" AND coalesce (dep.nombre + ' ' + dep.apellido1 + ' ' + dep.apellido2 , deo.nombre)= ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(stiponombrepromotor))
            End If

            ' The NIF is compared on the shared entity row, so this filter covers both people and
            ' organisms.
            If Trim(stiponifpromotor) <> "" Then
                query.Append(" AND dee.nif= ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(stiponifpromotor))
            End If


            ' The two bounds form a half-open range: the from value is inclusive and the to value
            ' is exclusive. To include all of the last day, pass the following day. Either bound
            ' can be given alone.
            If Trim(sentrefechaentrada) <> "" Then
                query.Append(" AND ex.fecha_entrada>=")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(sentrefechaentrada))
            End If

            If Trim(syfechaentrada) <> "" Then
                query.Append(" AND ex.fecha_entrada< ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(syfechaentrada))
            End If
            ' Sorting uses the converted datetime and not the display column, because dd/mm/yyyy
            ' text would order by day number before month and year.
            query.Append(" order by CONVERT(datetime, ex.fecha_entrada) DESC ")

            ' Nothing is executed here. The command is returned to the caller to run.
            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

            Return cmd
        Catch e As Exception
            ' cmd is assigned only in the last step, so on most failures it is still Nothing and
            ' only the logging and rethrow take place.
            If Not (cmd Is Nothing) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            ' The exception is written to the server log and replaced by a new LogSavedException,
            ' which is created without the original exception.
            LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            query = Nothing
        End Try
    End Function


    ''' <summary>
    '''Realiza select de expediente segun parametros
    ''' </summary>
    ''' <param name='iIdIdioma'>Identificador del idioma en el que se desean
    ''' recuperar los datos de los tipos de documentos. 1: Castellano.
    '''                                                 2: Catalán</param>
    ''' <returns>Objeto que implementa el interface IDbCommand con la orden textual necesaria
    ''' para recuperar la info</returns>
    Public Function dbCmdEncuentraExpedientesDeColegiadoEnSociedad(ByVal iCodigoColegiado As Integer, _
                                            ByVal ScodigoExpediente As String, ByVal iIdIdioma As Integer, ByVal stiposituacion As String, _
                                             ByVal ssituacion As String, ByVal imunicipio As Number, ByVal itipotrabajo As Number, _
                                             ByVal iclaseencargo As Number, ByVal iestado As Number, ByVal stipotitulo As String, _
                                             ByVal stitulo As String, ByVal stiponombrepromotor As String, _
                                             ByVal snombrepromotor As String, ByVal stiponifpromotor As String, ByVal snifpromotor As String, _
                                             ByVal sentrefechaentrada As String, ByVal syfechaentrada As String, _
                                             ByVal inumreg As Integer) As IDbCommand
        ' Runs the same search as dbCmdEncuentraExpedientesDeColegiado but through
        ' Documentos_Colegiados_sociedades, and keeps only rows with firma = 1.
        ' id_colegiado_sociedad is aliased as id_colegiado, so both results expose the same column
        ' names.
        Dim query As StringBuilder
        Dim cmd As IDbCommand
        Try
            query = New StringBuilder(1805)


            query.Append("SELECT DISTINCT ex.id_expediente as id_expediente,ex.expediente_codigo as codigo , ex.titulo as titulo , convert(varchar,ex.fecha_entrada,103) as fecha_entrada , ")
            query.Append("CONVERT(datetime, ex.fecha_entrada) as fechen, EX.ID_ESTATUS, dc.id_colegiado_sociedad as id_colegiado")
            query.Append(", agi.nombre,  ex.id_trabajo as id_trabajo, dd.Id_Domicilio ")
            query.Append("FROM expedientes ex ")
            query.Append("INNER JOIN Documentos_Colegiados_sociedades dc ON ex.Id_Expediente = dc.Id_Expediente ")
            query.Append("INNER JOIN datos_objetos_domicilios dod ON ex.id_expediente = dod.id_objeto_con_domicilio ")
            query.Append("INNER JOIN documentos_encargantes de ON ex.id_expediente = de.id_expediente ")
            query.Append("INNER JOIN encargantes ON de.id_encargante = encargantes.id_encargante ")
            query.Append("INNER JOIN datos_entidades_entidades dee ON encargantes.id_encargante ")
            query.Append("= dee.id_entidad ")
            query.Append("INNER JOIN datos_domicilios dd ON dod.id_domicilio = dd.id_domicilio ")
            query.Append("INNER JOIN tipos_areas_geograficas ag ON dd.id_municipio = ag.id_area ")
            query.Append("INNER JOIN tipos_areas_geograficas_idiomas agi ON ag.id_area = agi.id_area ")
            query.Append("LEFT OUTER JOIN datos_entidades_organismos deo ON dee.id_entidad = deo.id_entidad ")
            query.Append("LEFT OUTER JOIN datos_entidades_personas dep ON dee.id_entidad = dep.id_entidad ")
            query.Append("WHERE agi.id_idioma = ")
            query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(iIdIdioma))


            ' As in the previous function, the Integer is never empty text, so this condition on
            ' the sociedades table's id_colegiado is always appended.
            If Trim(iCodigoColegiado) <> "" Then
                query.Append(" AND dc.id_colegiado = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(iCodigoColegiado))
            End If
            If Trim(ScodigoExpediente) <> "" Then
                query.Append(" AND ex.expediente_codigo = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(ScodigoExpediente))
            End If

            ' The cutoffs are the same as before: -99 leaves the municipality open, and -1 leaves
            ' the next three filters open.
            If Database.Item("DBCentral").QueryLiteral.fromNumber(imunicipio) > -99 Then
                query.Append(" AND agi.id_area = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(imunicipio))
            End If

            If Database.Item("DBCentral").QueryLiteral.fromNumber(itipotrabajo) > -1 Then
                query.Append(" AND ex.id_trabajo = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(itipotrabajo))
            End If

            If Database.Item("DBCentral").QueryLiteral.fromNumber(iclaseencargo) > -1 Then
                query.Append(" AND ex.id_clase_encargo = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(iclaseencargo))
            End If

            If Database.Item("DBCentral").QueryLiteral.fromNumber(iestado) > -1 Then
                query.Append(" AND ex.id_estatus = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(iestado))
            End If
            If Trim(stiposituacion) <> "" Then
                query.Append(" AND dd.calle =")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(stiposituacion))
            End If
            If Trim(stipotitulo) <> "" Then
                query.Append(" AND ex.titulo =")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(stipotitulo))
            End If

            If Trim(stiponombrepromotor) <> "" Then
                query.Append(" AND coalesce (dep.nombre + ' ' + dep.apellido1 + ' ' + dep.apellido2 , deo.nombre)= ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(stiponombrepromotor))
            End If

            If Trim(stiponifpromotor) <> "" Then
                query.Append(" AND dee.nif =")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(stiponifpromotor))
            End If


            If Trim(sentrefechaentrada) <> "" Then
                query.Append(" AND ex.fecha_entrada>=")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(sentrefechaentrada))
            End If

            If Trim(syfechaentrada) <> "" Then
                query.Append(" AND ex.fecha_entrada< ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(syfechaentrada))
            End If
            ' The firma condition has to stay after the optional filters and before ORDER BY to
            ' keep the SQL valid.
            query.Append("  AND dc.firma=1 ")
            query.Append(" order by CONVERT(datetime, ex.fecha_entrada) DESC ")
            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

            Return cmd
        Catch e As Exception
            If Not (cmd Is Nothing) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            query = Nothing
        End Try
    End Function
    ''' <summary>
    '''Realiza select de expediente segun parametros
    ''' </summary>
    ''' <param name='iIdIdioma'>Identificador del idioma en el que se desean
    ''' recuperar los datos de los tipos de documentos. 1: Castellano.
    '''                                                 2: Catalán</param>
    ''' <returns>Objeto que implementa el interface IDbCommand con la orden textual necesaria
    ''' para recuperar la info</returns>
    Public Function dbCmdEncuentraDocumentos(ByVal iIdColegiado As Integer, ByVal iIdIdioma As Integer, _
                                     ByVal scodigoExpediente As String, _
                                     ByVal scodigodocumento As String, ByVal itipotramitacion As Number, _
                                     ByVal iestadovisado As Number, ByVal sentrefechaentrada As String, _
                                     ByVal syfechaentrada As String, ByVal sentrefechavisado As String, _
                                     ByVal syfechavisado As String, ByVal stipotitulo As String, ByVal stitulo As String, _
                                     ByVal stipoincidencias As String, ByVal sincidencias As String, _
                                     ByVal inumreg As Integer) As IDbCommand
        ' Lists the documents tied to one colegiado with each document's latest state description,
        ' dd/mm/yyyy entry and visado dates, and a display title. The colegiado condition is
        ' always present; the others are optional.
        Dim query As StringBuilder
        Dim cmd As IDbCommand
        Try
            query = New StringBuilder(1488)
            query.Append("SELECT expe.expediente_codigo , doc.id_documento ")
            ' The correlated subquery takes the state row with the latest
            ' ultima_modificacion_fecha for the document's workflow object. A document with no
            ' state rows gets NULL here.
            query.Append(", (SELECT top 1 TEDO.Descripcion FROM Estados_Documentos EDO INNER JOIN TIPOS_Estados_Documento TEDO ON EDO.Id_Estado_Documento = TEDO.Id_Estado_Documento WHERE doc.id_objeto_unico_workflow=edo.id_objeto_unico_workflow order by EDO.ultima_modificacion_fecha desc) as estado ")
            ' For example, Titulo "Proyecto" with titulo_complementario "Anexo" gives "Proyecto
            ' (Anexo)". An empty or NULL complement leaves just "Proyecto".
            query.Append(", convert(varchar,doc.fecha_entrada,103) as fecha_entrada, convert(varchar,doc.fecha_visado,103) as fecha_visado, Case when (doc.titulo_complementario=''  or doc.titulo_complementario is null) then doc.Titulo else doc.Titulo + ' (' + doc.titulo_complementario + ')' End as titulo, expe.Id_Expediente ")
            query.Append("FROM expedientes expe ")
            query.Append("INNER JOIN documentos doc ON expe.id_expediente = doc.id_expediente ")
            ' Joining on both expediente and document id keeps only documents the colegiado is
            ' linked to individually, not every document of an expediente they appear in.
            query.Append("INNER JOIN documentos_colegiados dc ON doc.Id_Expediente = dc.Id_Expediente AND doc.Id_Documento = dc.Id_Documento ")
            ' This inner join drops documents whose id_visado_tramite has no matching row in
            ' tipos_documentos_visadotramite.
            query.Append("INNER JOIN tipos_documentos_visadotramite tdvt ON doc.id_visado_tramite ")
            query.Append("= tdvt.id_visado_tramite ")

            query.Append("WHERE dc.id_colegiado = ")
            query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(iIdColegiado))
            ' Unlike the date filters, the two code filters are not trimmed, so a value made only
            ' of spaces still adds a condition.
            If scodigoExpediente <> "" Then
                query.Append(" AND expe.expediente_codigo = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(scodigoExpediente))
            End If
            If scodigodocumento <> "" Then
                query.Append(" AND doc.id_documento = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(scodigodocumento))
            End If

            ' Both tramitación type and visado state use -99 as the cutoff, so a caller passes -99
            ' to mean "any".
            If Database.Item("DBCentral").QueryLiteral.fromNumber(itipotramitacion) > -99 Then

                query.Append(" AND tdvt.id_visado_tramite = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(itipotramitacion))
                query.Append(" ")


            End If

            ' Only the most recent state is compared, the same one shown in the estado column. A
            ' document that held this state earlier but has since moved on is excluded.
            If Database.Item("DBCentral").QueryLiteral.fromNumber(iestadovisado) > -99 Then
                query.Append(" AND (SELECT top 1 EDO.Id_Estado_Documento FROM Estados_Documentos EDO WHERE doc.id_objeto_unico_workflow=edo.id_objeto_unico_workflow order by EDO.ultima_modificacion_fecha desc) = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(iestadovisado))

            End If
            If Trim(sentrefechaentrada) <> "" Then
                query.Append(" AND doc.fecha_entrada>=")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(sentrefechaentrada))
            End If

            If Trim(syfechaentrada) <> "" Then
                query.Append(" AND doc.fecha_entrada< ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(syfechaentrada))
            End If

            ' This is a half-open range like the entry dates. A document with no fecha_visado
            ' drops out as soon as either bound is given, because comparisons with NULL are never
            ' true.
            If Trim(sentrefechavisado) <> "" Then
                query.Append(" AND doc.fecha_visado>=")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(sentrefechavisado))
            End If

            If Trim(syfechavisado) <> "" Then
                query.Append(" AND doc.fecha_visado< ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(syfechavisado))
            End If

            ' stipotitulo matches the expediente's title, not the document title shown in the
            ' results.
            If Trim(stipotitulo) <> "" Then
                query.Append(" AND expe.titulo = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(stipotitulo))
            End If


            query.Append(" order by CONVERT(datetime, doc.Fecha_Entrada) DESC ")

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

            Return cmd
        Catch e As Exception
            If Not (cmd Is Nothing) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            query = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Selecciona los UltimosDocumentos para presentar la situación de cada uno
    ''' </summary>
    ''' <param name="sEstados">Estados de los documentos que perte¡necerán al recordset</param>
    ''' <param name="iNumeroUltimosDocumentos">Número de los últimos documentos a visualizar</param>
    Public Function dbCmdSelectUltimosDocumentos(ByVal SUsuarioColegiado As String, ByVal iEstadoDocumentoPadre As Integer, _
                                                ByVal sEstados As String, ByVal iNumeroUltimosDocumentos As Integer, _
                                                ByVal iIdColegiado As Integer) As IDbCommand
        ' Returns at most iNumeroUltimosDocumentos of the newest documents, either still pending
        ' or already visado. Each row carries its latest state among a set of states the caller
        ' gives.
        Dim query As StringBuilder
        Dim cmd As IDbCommand
        Try
            query = New StringBuilder(1063)

            ' TOP applies after DISTINCT and the newest-first ORDER BY, so a value of 10 returns
            ' the ten most recent distinct rows.
            query.Append("SELECT DISTINCT TOP ")
            query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(iNumeroUltimosDocumentos))
            query.Append(" expedientes.expediente_codigo as expediente_codigo , documentos.id_documento as id_documento, expedientes.id_expediente")
            query.Append(", convert(varchar,documentos.fecha_entrada,103) as fecha_entrada ")
            ' The subquery picks the latest state that appears in sEstados, or 0 if there is none.
            ' For example, with sEstados "3,5" and a history of 5 then 7, the result is 5; with a
            ' history of only 7, it is 0.
            query.Append(",isnull((SELECT top 1 TEDO.id_estado_documento FROM Estados_Documentos EDO INNER JOIN ")
            query.Append("TIPOS_Estados_Documento TEDO ON EDO.Id_Estado_Documento = TEDO.Id_Estado_Documento WHERE ")
            query.Append("documentos.id_objeto_unico_workflow=edo.id_objeto_unico_workflow AND EDO.Id_Estado_Documento IN (")
            query.Append(ListaDeNumeros(sEstados))
            query.Append(") order by EDO.ultima_modificacion_fecha desc),0) as estado")
            query.Append(", convert(varchar,documentos.fecha_visado,103) as fecha_visado ")
            query.Append(", Case when (documentos.titulo_complementario=''  or documentos.titulo_complementario is null) ")
            query.Append("then Documentos.Titulo else Documentos.Titulo + ' (' + documentos.titulo_complementario + ')' End as titulo ")
            query.Append(", documentos_colegiados.id_colegiado ")
            ' existeestado is 0 when the left join found no Estados_Documentos row. Only the join
            ' key comes from Estados_Documentos, so DISTINCT folds the one-row-per-state
            ' duplicates back together. The unnamed CONVERT column is needed because SQL Server
            ' requires ORDER BY expressions to appear in the select list when DISTINCT is used.
            query.Append(", expedientes.titulo as exptitulo, agi.nombre as municipio, CONVERT(datetime, documentos.Fecha_Entrada), isnull(Estados_Documentos.Id_Objeto_Unico_WorkFlow,0) as existeestado, dod.id_domicilio ")
            query.Append(" FROM         Expedientes INNER JOIN ")
            query.Append(" Documentos ON Expedientes.Id_Expediente = Documentos.Id_Expediente INNER JOIN ")
            query.Append(" Documentos_Colegiados ON Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente AND  ")
            query.Append(" Documentos.Id_Documento = Documentos_Colegiados.Id_Documento INNER JOIN ")
            query.Append(" DATOS_Objetos_Domicilios AS dod ON Expedientes.Id_Expediente = dod.id_Objeto_Con_Domicilio INNER JOIN ")
            query.Append(" DATOS_Domicilios AS dd ON dod.Id_Domicilio = dd.Id_Domicilio INNER JOIN ")
            query.Append(" Tipos_Areas_Geograficas AS ag ON dd.Id_Municipio = ag.Id_Area INNER JOIN ")
            query.Append(" TIPOS_Areas_Geograficas_Idiomas AS agi ON ag.Id_Area = agi.Id_Area LEFT OUTER JOIN ")
            query.Append(" Estados_Documentos ON Documentos.Id_Objeto_Unico_WorkFlow = Estados_Documentos.Id_Objeto_Unico_WorkFlow ")
            query.Append("WHERE ")

            ' An iIdColegiado of 0 filters by the user value in SUsuarioColegiado instead of by
            ' colegiado id.
            If iIdColegiado = 0 Then
                query.Append("( arq_atributos.id_ambito = 7 ) AND ( arq_atributos.id_atributo = 1 ")
                query.Append(" ) AND ( arq_atributos.valor = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(SUsuarioColegiado))
                query.Append(" ")
                query.Append(") ")
            Else
                query.Append(" documentos_colegiados.id_colegiado = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromString(iIdColegiado))
                query.Append(" ")

            End If
            ' These fixed conditions exclude one work type and always take municipality names in
            ' language 1.
            query.Append(" AND documentos.id_tipo_trabajo <> 10 ")
            query.Append(" AND agi.id_idioma = 1 ")

            'Filtramos los estados
            'Si la opcion es 0 mostramos las tramitaciones pendientes
            If iEstadoDocumentoPadre = 0 Then
                query.Append(" AND documentos.fecha_visado is null ")
                'Sino mostramos las finalizadas
            Else
                query.Append(" AND documentos.fecha_visado is not null ")
            End If

            ' Sorting uses the converted datetime so that ordering and TOP follow real chronology,
            ' not dd/mm/yyyy text.
            query.Append(" order by CONVERT(datetime, documentos.Fecha_Entrada) DESC ")


            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

            Return cmd
        Catch e As Exception
            If Not (cmd Is Nothing) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            query = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Selecciona los datos de un documento determinado
    ''' </summary>
    Public Function dbCmdMuestradatosdocumentoweb(ByVal scodigoExpediente As String, _
                                     ByVal scodigodocumento As String) As IDbCommand

        ' Fetches one document by expediente id and document id, returning its latest state
        ' description and id_objeto_unico_avisable. scodigoExpediente is compared against
        ' id_expediente, not expediente_codigo, so it must carry the internal id.
        Dim query As StringBuilder
        Dim cmd As IDbCommand
        Try
            query = New StringBuilder(1488)
            query.Append("SELECT expe.expediente_codigo , doc.id_documento ")
            query.Append(", (SELECT top 1 TEDO.Descripcion FROM Estados_Documentos EDO INNER JOIN TIPOS_Estados_Documento TEDO ON EDO.Id_Estado_Documento = TEDO.Id_Estado_Documento WHERE doc.id_objeto_unico_workflow=edo.id_objeto_unico_workflow order by EDO.ultima_modificacion_fecha desc) as estado ")
            query.Append(", doc.id_objeto_unico_avisable ")
            query.Append("FROM expedientes expe ")
            query.Append("INNER JOIN documentos doc ON expe.id_expediente = doc.id_expediente ")
            ' Nothing collapses rows here, so the document appears once for each
            ' documentos_colegiados row that links it.
            query.Append("INNER JOIN documentos_colegiados dc ON doc.Id_Expediente = dc.Id_Expediente AND doc.Id_Documento = dc.Id_Documento ")
            query.Append("INNER JOIN tipos_documentos_visadotramite tdvt ON doc.id_visado_tramite ")
            query.Append("= tdvt.id_visado_tramite ")


            query.Append(" WHERE expe.id_expediente = ")
            query.Append(Database.Item("DBCentral").QueryLiteral.fromString(scodigoExpediente))

            query.Append(" AND doc.id_documento = ")
            query.Append(Database.Item("DBCentral").QueryLiteral.fromString(scodigodocumento))


            query.Append(" order by CONVERT(datetime, doc.Fecha_Entrada) DESC ")

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

            Return cmd
        Catch e As Exception
            If Not (cmd Is Nothing) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            query = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Selecciona los avisos que se han emitido para un documento determinado
    ''' </summary>
    Public Function dbCmdSelectAvisosEnviadosweb(ByVal iIdExpediente As Integer, _
                                                ByVal iIddocumento As Integer, _
                                                ByVal iIdaviso As Integer, _
                                                ByVal iIdTipoSerie As Integer, _
                                                ByVal iIdTipoCanal As Integer) As IDbCommand
        ' Lists the notices recorded for one document, matched through id_objeto_unico_avisable,
        ' with series and channel descriptions resolved. A value of -1 for aviso, canal or serie
        ' means no restriction. For example, iIdTipoCanal 2 with the others at -1 adds only the
        ' channel condition.
        Dim query As StringBuilder
        Dim cmd As IDbCommand
        Try
            query = New StringBuilder(449)
            query.Append("SELECT id_aviso , TIPOS_series.Descripcion as serie , TIPOS_Canales.Descripcion as canal , id_tipo_formato_aviso ")
            query.Append(", id_entidad , fecha_generacion , mensaje , fecha_aviso , usuario_registra ")
            ' The inner joins drop notices whose channel or series has no matching type row. With
            ' no ORDER BY, rows come back in whatever order the database chooses.
            query.Append("FROM histo_avisos INNER JOIN documentos ON histo_avisos.Id_objeto_unico_avisable=documentos.Id_objeto_unico_avisable ")
            query.Append("INNER JOIN Tipos_canales ON Histo_Avisos.Id_Tipo_Canal = TIPOS_Canales.Id_Tipo_Canal ")
            query.Append("INNER JOIN Tipos_Series ON Histo_Avisos.Id_Tipo_Serie = TIPOS_Series.Id_Tipo_Serie ")


            query.Append(" WHERE Documentos.Id_Expediente= ")
            query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(iIdExpediente))

            query.Append(" AND Documentos.Id_documento = ")
            query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(iIddocumento))

            If iIdaviso <> -1 Then
                query.Append(" AND ( id_aviso = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(iIdaviso))
                query.Append(") ")
            End If


            If iIdTipoCanal <> -1 Then
                query.Append(" AND ( Histo_Avisos.Id_Tipo_Canal = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(iIdTipoCanal))
                query.Append(") ")
            End If


            If iIdTipoSerie <> -1 Then
                query.Append(" AND ( Histo_Avisos.Id_Tipo_Serie = ")
                query.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(iIdTipoSerie))
                query.Append(" ) ")
            End If

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

            Return cmd
        Catch e As Exception
            If Not (cmd Is Nothing) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            query = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Turns comma-separated text such as "3, 7,,12" into numeric literals joined by commas,
    ''' skipping blank items. Each item goes through Integer.Parse, so a non-numeric entry throws
    ''' FormatException. In dbCmdSelectUltimosDocumentos that exception lands in its catch and is
    ''' logged. Parsing before formatting means only integers reach the SQL text.
    ''' </summary>
    Private Function ListaDeNumeros(ByVal sLista As String) As String
        Dim lista As New StringBuilder()
        For Each sValor As String In sLista.Split(","c)
            If Trim(sValor) <> "" Then
                ' A comma goes before every item except the first, so skipped blanks never leave
                ' ",," in the output.
                If lista.Length > 0 Then lista.Append(",")
                lista.Append(Database.Item("DBCentral").QueryLiteral.fromNumber(Integer.Parse(Trim(sValor))))
            End If
        Next
        Return lista.ToString()
    End Function

End Module
