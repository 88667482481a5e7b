' Builds, without running them, SQL SELECT commands on the "DBCentral" database for documents:
' their open workflow states, recent document listings, open documents and owner entities of an
' encargante, fees, technical data, building phases and baremacion parameters. Each function
' appends SQL text to a StringBuilder, turns numeric and date arguments into literals through that
' database's QueryLiteral, and wraps the text with NewCommand. Each one handles errors the same
' way: it disposes any command already made, writes the exception to the server log and throws
' LogSavedException. The id_objeto_unico_workflow column returned by
' dbCmdSelectDocumentosAbiertosDeEntidadEncargante is the column that
' dbCmdSelectEntidadesPropietariosEnTrabajos reads from each row of the table it receives.
Imports Generic.Databases
Imports Generic.Log.Server
Imports System.Text


Partial Public Module Consultas




#Region "EstructuraDocumentalWebCe"


    ''' <summary>
    ''' Returns the open workflow states of an expediente's documents. It joins documentos to
    ''' estados_documentos on the workflow object id and keeps only state rows whose fecha_final is
    ''' null, so each row pairs a document (as Id_Trabajo) with a state it is still in. A document
    ''' with several open states gives several rows.
    ''' </summary>
    Friend Function dbCmdSelectEstadosDocumentosEstructuraDocumentalWebCe(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.IDbCommand
        Dim sQuery As Text.StringBuilder
        Dim dbCmdSelect As System.Data.IDbCommand

        Try
            ' The capacity of 326 only sets the builder's starting size; longer text still fits
            ' because the builder grows.
            sQuery = New System.Text.StringBuilder(326)

            sQuery.Append("Select d.id_documento As Id_Trabajo , ed.id_estado_documento ")
            sQuery.Append("FROM documentos d ")
            sQuery.Append("INNER JOIN estados_documentos ed On d.id_objeto_unico_workflow = ed.id_objeto_unico_workflow ")
            ' Numbers become SQL text through DBCentral's QueryLiteral.FromNumber, so the literal
            ' format follows that database's rules rather than the current culture.
            sQuery.Append("WHERE ( ( d.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sQuery.Append(") And ( ( ed.fecha_final Is NULL ) ) ")
            sQuery.Append(") ")

            ' -1 means "every document of the expediente"; any other value, including 0, adds a
            ' filter. For example, (12, -1) lists all open states in expediente 12, while (12, 3)
            ' lists only those of document 3.
            If iIdDocumento <> -1 Then
                ' This is appended after the WHERE clause's closing parenthesis, so it is ANDed
                ' with the whole expediente and fecha_final condition.
                sQuery.Append(" And id_documento= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            End If


            ' The command is only created here. The caller executes it and owns its disposal.
            dbCmdSelect = Database.Item("DBCentral").NewCommand(sQuery.ToString)
        Catch ex As Exception
            ' Releases any command already built before the failure is logged, so it is not left
            ' behind when the exception propagates.
            If dbCmdSelect IsNot Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If

            ' Logs the original exception, then throws a new LogSavedException with no arguments,
            ' so callers learn that the error is already in the log file.
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sQuery = Nothing
        End Try

        Return dbCmdSelect

    End Function

#End Region


    ''' <summary>
    ''' Lists recent documents that have a workflow object. Each row holds a composite code, titles,
    ''' the municipality name, the first encargante's name, the current internal state and the last
    ''' change in Estructura_Documental. The rows can be filtered by a list of workflow ids, by an
    ''' entry-date range and, when TORNERA is set, by Anulado.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosRecientesParaInicioTorneRaWebCe(ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, _
                                                                            ByVal iIdEntidadPropietario As Integer, ByVal sDocumentosIn As String) As System.Data.IDbCommand
        Dim sQuery As Text.StringBuilder
        Dim dbCmdSelect As System.Data.IDbCommand

        Try
            ' A starting capacity of 1000 keeps the long SELECT from forcing many buffer
            ' reallocations.
            sQuery = New System.Text.StringBuilder(1000)

            ' Expediente_Codigo uses Expediente_Codigo_Estudio when expediente_codigo is null,
            ' then appends a comma and the document id. For example, code "E-100" and document 7
            ' give "E-100,7". DISTINCT is needed because the join to Estructura_Documental can
            ' repeat a document once per structure row.
            sQuery.Append(" Select  DISTINCT    Case When expedientes.Expediente_Codigo Is null Then expedientes.Expediente_Codigo_Estudio +','+convert(varchar,documentos.id_Documento) collate SQL_Latin1_General_CP1_CI_AI  " & _
                          "Else  expediente_codigo+','+convert(varchar,documentos.id_Documento) End As Expediente_Codigo, " & _
                          "Documentos.Id_Documento As Id_Trabajo,Expedientes.Antecedente , Expedientes.Expediente_Codigo_estudio, Documentos.Fecha_Entrada ,   Documentos.Fecha_Visado As Fecha_Tramitacion, ")
            sQuery.Append("  Expedientes.Titulo As Titulo_Expediente, Documentos.Titulo As Titulo_Trabajo, TIPOS_Areas_Geograficas_Idiomas.Nombre As Concello, ")
            ' Promotor takes the first encargante row. COALESCE returns "apellido1 apellido2,
            ' nombre" from the person data, or the organism name when that concatenation is null,
            ' for instance because there is no person row for the encargante.
            sQuery.Append("(Select  top 1 coalesce(datos_entidades_personas.apellido1 +' '+datos_entidades_personas.apellido2+', '+datos_entidades_personas.nombre,datos_entidades_organismos.nombre) AS Nombre FROM (Documentos_Encargantes LEFT JOIN DATOS_ENTIDADES_Personas ON Documentos_Encargantes.id_Encargante = DATOS_ENTIDADES_Personas.Id_Entidad) LEFT JOIN DATOS_ENTIDADES_Organismos ON Documentos_Encargantes.id_Encargante = DATOS_ENTIDADES_Organismos.Id_Entidad WHERE (((Documentos_Encargantes.Id_Expediente)=Documentos.Id_expediente) AND ((Documentos_Encargantes.Id_Documento)=Documentos.Id_documento)) )  As Promotor, ")
            ' Estado is returned as an empty-string column. The query gives it no value of its
            ' own.
            sQuery.Append(" '' as Estado,   ")
            sQuery.Append(" Documentos.Id_Expediente, Documentos.Id_Objeto_Unico_WorkFlow, documentos.envioCompleto as Entrega_Cerrada, ")
            ' Id_Estado_Interno is the highest id among the document's open states that belong to
            ' the listed set and have a language-2 row in the type table. It is null when the
            ' document has no such open state.
            sQuery.Append(" (SELECT max(estados_documentos.id_Estado_documento) FROM estados_documentos inner join tipos_estados_documento_idiomas on estados_documentos.Id_Estado_Documento = tipos_estados_documento_idiomas.Id_Estado_Documento " & _
                          "WHERE documentos.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow And estados_documentos.id_estado_documento in (0,1,2,3,4,5,6,7,9,18,20,22  )  And estados_documentos.fecha_final Is NULL And id_idioma=2) AS Id_Estado_Interno, ")
            ' Ultima_Modificacion is the latest modification date across the document's
            ' Estructura_Documental rows. It is also the sort key at the end of the query.
            sQuery.Append(" (SELECT max(ultima_modificacion_fecha) FROM Estructura_Documental WHERE Documentos.Id_Expediente = Estructura_Documental.Id_Expediente And Documentos.Id_Documento = Estructura_Documental.Id_Documento) as Ultima_Modificacion, ")
            sQuery.Append(" Id_Visado_Tramite , presentado, en_revision,Id_Tipo_Documento_Titulo ")
            ' Every join here is INNER, so a document is left out if its expediente has no address
            ' link, if the municipality has no name row, or if it has no Estructura_Documental
            ' rows.
            sQuery.Append(" FROM ((DATOS_Domicilios INNER JOIN TIPOS_Areas_Geograficas_Idiomas On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area) INNER JOIN ((Expedientes INNER JOIN DATOS_Objetos_Domicilios On Expedientes.Id_Expediente = DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio) INNER JOIN Documentos On Expedientes.Id_Expediente = Documentos.Id_Expediente) ")
            sQuery.Append(" On DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio) INNER JOIN Estructura_Documental On (Documentos.Id_Documento = Estructura_Documental.Id_Documento) And (Documentos.Id_Expediente = Estructura_Documental.Id_Expediente) ")
            ' This parenthesis opens the main condition group, which closes after the language
            ' test. The optional workflow id list is placed inside the group.
            sQuery.Append(" WHERE ( ((Documentos.Id_Objeto_Unico_WorkFlow)<>0)  ")

            ' sDocumentosIn is a comma-separated list of workflow ids. Each entry is trimmed and
            ' kept only if Long.TryParse accepts it, so "5, x ,9" produces "In ( 5,9)".
            If sDocumentosIn <> "" Then
                Dim lIdsDocumentos As New List(Of String)
                For Each sIdDocumento As String In sDocumentosIn.Split(","c)
                    Dim lIdDocumento As Long = 0
                    If Long.TryParse(sIdDocumento.Trim, lIdDocumento) Then
                        lIdsDocumentos.Add(Database.Item("DBCentral").QueryLiteral.FromNumber(lIdDocumento))
                    End If
                Next
                sQuery.Append(" And Documentos.Id_Objeto_Unico_WorkFlow In ( " & String.Join(",", lIdsDocumentos) & ")")
            End If

            ' Only the current address link is used, meaning the one whose FECHA_FINAL is still
            ' null.
            sQuery.Append("And ((DATOS_OBJETOS_DOMICILIOS.FECHA_FINAL) Is NULL ")
            sQuery.Append(") ")
            sQuery.Append("And ((TIPOS_Areas_Geograficas_Idiomas.Id_Idioma) = ")
            sQuery.Append(2) 'Este valor es el idioma.
            sQuery.Append(")  ) ")

            ' A Date left at its default value (Nothing) turns off the matching bound.
            ' Fecha_entrada is checked inclusively against the start and exclusively against the
            ' end, so 1 March to 1 April covers March entries stamped at any time of day.
            If dtFechaInicial <> Nothing Then
                sQuery.Append("And ((Documentos.Fecha_entrada)>= ")
                sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
                sQuery.Append(") ")
            End If

            If dtFechaFinal <> Nothing Then
                sQuery.Append("And ((Documentos.Fecha_entrada)< ")
                sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
                sQuery.Append(") ")
            End If


            ' Documents with Anulado set are excluded only when TORNERA is on.
            ' Otherwise they are listed.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                sQuery.Append(" And  Documentos.Anulado Is null ")
            End If
            ' Documents whose structure changed most recently come first.
            sQuery.Append(" order by  Ultima_Modificacion desc  ")

            dbCmdSelect = Database.Item("DBCentral").NewCommand(sQuery.ToString)
        Catch ex As Exception
            If dbCmdSelect IsNot Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sQuery = Nothing
        End Try

        Return dbCmdSelect

    End Function


    ''' <summary>
    ''' Returns the expediente, document and workflow ids of documents where the given entity is an
    ''' encargante. It keeps only documents whose EnvioCompleto is 0 and whose Anulado is null.
    ''' </summary>
    Public Function dbCmdSelectDocumentosAbiertosDeEntidadEncargante(ByVal idEntidadEncargante As Integer) As System.Data.IDbCommand
        Dim sQuery As Text.StringBuilder
        Dim dbCmdSelect As System.Data.IDbCommand

        Try
            sQuery = New System.Text.StringBuilder(274)

            sQuery.Append(" SELECT   Documentos.Id_Expediente, documentos.Id_documento, documentos.Id_Objeto_Unico_workflow ")
            sQuery.Append("FROM   Documentos INNER JOIN ")
            sQuery.Append("  Documentos_Encargantes ON Documentos.Id_Expediente = Documentos_Encargantes.Id_Expediente AND Documentos.Id_Documento = Documentos_Encargantes.Id_Documento ")
            sQuery.Append(" WHERE   (Documentos.EnvioCompleto = 0) And (Documentos.Anulado Is NULL)   ")
            ' Because this condition follows the joined tables, a document appears once for each
            ' encargante row that matches the entity.
            sQuery.Append(" And id_encargante = " & Database.Item("DBCentral").QueryLiteral.FromNumber(idEntidadEncargante))

            dbCmdSelect = Database.Item("DBCentral").NewCommand(sQuery.ToString)
        Catch ex As Exception
            If dbCmdSelect IsNot Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sQuery = Nothing
        End Try

        Return dbCmdSelect

    End Function


    ''' <summary>
    ''' Finds the owner-entity links of the documents listed in a DataTable. The first SELECT
    ''' reaches the colegiado through Documentos_Colegiados and the second through
    ''' Documentos_Colegiados_Sociedades. Each one keeps the Entidades_Propietarios rows where the
    ''' colegiado's entity is the owner and the document's encargante is Id_Entidad. UNION merges
    ''' the two halves and drops duplicate rows.
    ''' </summary>
    Public Function dbCmdSelectEntidadesPropietariosEnTrabajos(ByVal dTableTrabajosAbiertos As System.Data.DataTable) As System.Data.IDbCommand
        Dim sQuery As Text.StringBuilder
        Dim dbCmdSelect As System.Data.IDbCommand
        ' Reused by both loops, since both halves need the same workflow ids.
        Dim dRowTrabajoAbierto As System.Data.DataRow

        Try
            sQuery = New System.Text.StringBuilder(274)

            sQuery.Append(" Select DISTINCT   Documentos_Encargantes.id_Encargante, Documentos_Colegiados.Id_Colegiado, Entidades_Propietarios.Id_Entidad_Actual, Entidades_Propietarios.id_Entidad_Propietario, Entidades_Propietarios.Id_Entidad ")
            sQuery.Append("From Documentos INNER Join  ")
            sQuery.Append(" Documentos_Encargantes On Documentos.Id_Expediente = Documentos_Encargantes.Id_Expediente And Documentos.Id_Documento = Documentos_Encargantes.Id_Documento INNER Join ")
            sQuery.Append(" Documentos_Colegiados On Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente And Documentos.Id_Documento = Documentos_Colegiados.Id_Documento INNER Join ")
            sQuery.Append(" ARQ_Colegiados On Documentos_Colegiados.Id_Colegiado = ARQ_Colegiados.Id_Colegiado INNER Join ")
            sQuery.Append(" DATOS_ENTIDADES_Entidades On ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad INNER Join ")
            sQuery.Append(" Expedientes On Documentos.Id_Expediente = Expedientes.Id_Expediente INNER Join ")
            sQuery.Append(" Entidades_Propietarios On DATOS_ENTIDADES_Entidades.Id_Entidad = Entidades_Propietarios.id_Entidad_Propietario And Documentos_Encargantes.id_Encargante = Entidades_Propietarios.Id_Entidad ")
            ' The list starts with 0 so that the IN clause stays valid even for an empty table.
            ' Rows with workflow ids 14 and 22 give "in  (0 ,14 ,22 )".
            sQuery.Append(" where documentos.id_objeto_unico_workflow in  (0")

            For Each dRowTrabajoAbierto In dTableTrabajosAbiertos.Rows
                ' Each row must have an id_objeto_unico_workflow column, and its value is written
                ' as its ToString text. If the column is missing, the DataRow indexer throws, and
                ' that error is logged and rethrown as LogSavedException.
                sQuery.Append(" ," & dRowTrabajoAbierto("id_objeto_unico_workflow").ToString)
            Next
            sQuery.Append(" )")

            ' UNION, not UNION ALL, so a link found through both the colegiado table and the
            ' sociedades table appears once.
            sQuery.Append(" UNION ")


            sQuery.Append(" Select DISTINCT   Documentos_Encargantes.id_Encargante, Documentos_Colegiados_Sociedades.Id_Colegiado, Entidades_Propietarios.Id_Entidad_Actual, Entidades_Propietarios.id_Entidad_Propietario, Entidades_Propietarios.Id_Entidad ")
            sQuery.Append("From Documentos INNER Join  ")
            sQuery.Append(" Documentos_Encargantes On Documentos.Id_Expediente = Documentos_Encargantes.Id_Expediente And Documentos.Id_Documento = Documentos_Encargantes.Id_Documento INNER Join ")
            sQuery.Append(" Documentos_Colegiados_Sociedades On Documentos.Id_Expediente = Documentos_Colegiados_Sociedades.Id_Expediente And Documentos.Id_Documento = Documentos_Colegiados_Sociedades.Id_Documento INNER Join ")
            sQuery.Append(" ARQ_Colegiados On Documentos_Colegiados_Sociedades.Id_Colegiado = ARQ_Colegiados.Id_Colegiado INNER Join ")
            sQuery.Append(" DATOS_ENTIDADES_Entidades On ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad INNER Join ")
            sQuery.Append(" Expedientes On Documentos.Id_Expediente = Expedientes.Id_Expediente INNER Join ")
            sQuery.Append(" Entidades_Propietarios On DATOS_ENTIDADES_Entidades.Id_Entidad = Entidades_Propietarios.id_Entidad_Propietario And Documentos_Encargantes.id_Encargante = Entidades_Propietarios.Id_Entidad ")
            sQuery.Append(" where documentos.id_objeto_unico_workflow in  (0")


            ' Repeats the same id list so that the second half covers exactly the same documents
            ' as the first.
            For Each dRowTrabajoAbierto In dTableTrabajosAbiertos.Rows
                sQuery.Append(" ," & dRowTrabajoAbierto("id_objeto_unico_workflow").ToString)
            Next
            sQuery.Append(" )")

            dbCmdSelect = Database.Item("DBCentral").NewCommand(sQuery.ToString)
        Catch ex As Exception
            If dbCmdSelect IsNot Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sQuery = Nothing
        End Try

        Return dbCmdSelect

    End Function


    ''' <summary>
    ''' Returns the fee row from honorarios for one document, with Dificultad and Dificultad_Final
    ''' renamed as Complejidad and Complejidad_Final. There is no row when no fee has been stored.
    ''' </summary>
    Public Function dbCmdSelectDocumentoPreciosWebCe(ByVal idExpediente As Integer, ByVal IdDocumento As Integer) As System.Data.IDbCommand
        Dim sQuery As Text.StringBuilder
        Dim dbCmdSelect As System.Data.IDbCommand

        Try
            sQuery = New System.Text.StringBuilder(274)

            sQuery.Append("Select Dificultad As Complejidad, Precio, Dificultad_Final As Complejidad_Final, Precio_Final ")
            sQuery.Append(" FROM honorarios ")
            sQuery.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sQuery.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))


            dbCmdSelect = Database.Item("DBCentral").NewCommand(sQuery.ToString)
        Catch ex As Exception
            If dbCmdSelect IsNot Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sQuery = Nothing
        End Try

        Return dbCmdSelect

    End Function


    ''' <summary>
    ''' Returns the baremacion parameters of one document with their description and value, ordered
    ''' by parameter id. The description comes from the parameter type table through an inner join,
    ''' so parameters without a type row are left out.
    ''' </summary>
    Public Function dbCmdSelectDocumentoOtrosTrabajosParametrosWebce(ByVal idExpediente As Integer, ByVal IdDocumento As Integer, ByVal iIdioma As Integer) As System.Data.IDbCommand
        Dim sQuery As Text.StringBuilder
        Dim dbCmdSelect As System.Data.IDbCommand

        Try
            sQuery = New System.Text.StringBuilder(274)

            sQuery.Append("SELECT  baremacion_parametros.id_Parametro, Descripcion as Nombre , Valor")
            sQuery.Append(" FROM baremacion_parametros inner join TIPOS_Baremacion_OtrosTrabajos_Parametros on baremacion_parametros.id_parametro = TIPOS_Baremacion_OtrosTrabajos_Parametros.id_parametro ")
            sQuery.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sQuery.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            sQuery.Append(" ORDER by id_parametro")

            dbCmdSelect = Database.Item("DBCentral").NewCommand(sQuery.ToString)
        Catch ex As Exception
            If dbCmdSelect IsNot Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sQuery = Nothing
        End Try

        Return dbCmdSelect

    End Function


    ''' <summary>
    ''' Returns the technical data of one document. The two dwelling counts are converted to int in
    ''' SQL so the caller receives integers, while PEM and Superficie keep their stored types.
    ''' </summary>
    Friend Function dbCmdSelectDatosTecnicosWebCe(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.IDbCommand
        Dim sQuery As Text.StringBuilder
        Dim dbCmdSelect As System.Data.IDbCommand

        Try
            ' No starting capacity is given here, so the builder starts at its default size and
            ' grows as needed.
            sQuery = New System.Text.StringBuilder

            sQuery.Append("Select  convert(int,Numero_Viviendas) as Numero_Viviendas , PEM, convert(int,Numero_Viviendas_Afectadas) as Numero_Viviendas_Afectadas , Superficie ")
            sQuery.Append("FROM Documentos_DatosTecnicos ")
            sQuery.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sQuery.Append(" And Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            dbCmdSelect = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If dbCmdSelect IsNot Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sQuery = Nothing
        End Try

        Return dbCmdSelect

    End Function

    ''' <summary>
    ''' Returns the building phases of one document with the phase name in the given language and
    ''' the Instalacion, Porcen, C and Honorarios columns, sorted by document and phase.
    ''' </summary>
    Public Function dbCmdSelectBaremacionFasesSqlServerWebCe(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer, ByVal iIdIdioma As Integer) As System.Data.IDbCommand
        Dim sQuery As Text.StringBuilder
        Dim dbCmdSelect As System.Data.IDbCommand

        Try
            sQuery = New System.Text.StringBuilder(366)

            sQuery.Append("SELECT Documentos_Fases_Edificacion.id_expediente , Documentos_Fases_Edificacion.id_documento , " & _
                          " TIPOS_Fases_Edificacion_idiomas.Nombre as Fase_Edificacion,   Instalacion , Porcentaje as Porcen, C ,Honorarios ")
            sQuery.Append("  From Documentos_Fases_Edificacion  INNER Join ")
            ' Honorarios_Edificacion is the outer side of the join. However, the WHERE clause
            ' tests columns from Documentos_Fases_Edificacion and the language table, so only fee
            ' rows matched to a phase named in that language come back.
            sQuery.Append("      TIPOS_Fases_Edificacion_idiomas  On Documentos_Fases_Edificacion.Id_Fase = TIPOS_Fases_Edificacion_idiomas.Id_Fase RIGHT OUTER Join  ")
            sQuery.Append(" Honorarios_Edificacion  On Documentos_Fases_Edificacion.Id_Fase = Honorarios_Edificacion.Id_Fase And Documentos_Fases_Edificacion.Id_Expediente = Honorarios_Edificacion.Id_Expediente And  ")
            sQuery.Append(" Documentos_Fases_Edificacion.Id_Documento = Honorarios_Edificacion.Id_Documento  ")
            ' The language id is inserted as its ToString text, while the expediente and document
            ' ids go through QueryLiteral.
            sQuery.Append(" where  TIPOS_Fases_Edificacion_idiomas.Id_idioma= " & iIdIdioma.ToString & " And Documentos_Fases_Edificacion.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sQuery.Append(" And Documentos_Fases_Edificacion.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            sQuery.Append(" order by  Documentos_Fases_Edificacion.id_documento, Documentos_Fases_Edificacion.id_fase ")


            dbCmdSelect = Database.Item("DBCentral").NewCommand(sQuery.ToString)
        Catch ex As Exception
            If dbCmdSelect IsNot Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sQuery = Nothing
        End Try

        Return dbCmdSelect

    End Function


    ''' <summary>
    ''' Returns the "other works" parameters of one document with their names in the given language.
    ''' Valor is converted to decimal(15,2), which rounds in SQL, so 3.456 becomes 3.46.
    ''' </summary>
    Public Function dbCmdSelectDocumentoOtrosTrabajosAntesGuiaParametrosWebCe(ByVal idExpediente As Integer, ByVal IdDocumento As Integer, ByVal iIdIdioma As Byte) As System.Data.IDbCommand
        Dim sQuery As Text.StringBuilder
        Dim dbCmdSelect As System.Data.IDbCommand

        Try
            sQuery = New System.Text.StringBuilder(274)

            sQuery.Append("SELECT id_expediente , id_documento , baremacion_parametros.id_Parametro, Nombre as Parametro , Convert(decimal(15,2),Valor) as Valor ")
            sQuery.Append(" FROM baremacion_parametros inner join TIPOS_Baremacion_OtrosTrabajos_Parametros_Idiomas on baremacion_parametros.id_parametro=TIPOS_Baremacion_OtrosTrabajos_Parametros_Idiomas.id_parametro ")
            sQuery.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(idExpediente))
            ' id_documento is qualified with baremacion_parametros because both joined tables are
            ' referenced in this query.
            sQuery.Append(" AND baremacion_parametros.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            ' The language id arrives as a Byte and also goes through FromNumber.
            sQuery.Append(" AND id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sQuery.Append(" ORDER by baremacion_parametros.id_parametro")

            dbCmdSelect = Database.Item("DBCentral").NewCommand(sQuery.ToString)
        Catch ex As Exception
            If dbCmdSelect IsNot Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sQuery = Nothing
        End Try

        Return dbCmdSelect

    End Function


    ''' <summary>
    ''' Returns the short name (Tipo_Trabajo) of each "other work" recorded for one document, in the
    ''' given language, joining the work rows to their language rows by id_trabajo.
    ''' </summary>
    Public Function dbCmdSelectDocumentoOtrosTrabajosAntesGuiaWebCe(ByVal idExpediente As Integer, ByVal IdDocumento As Integer, ByVal iIdioma As Byte) As System.Data.IDbCommand
        Dim sQuery As Text.StringBuilder
        Dim dbCmdSelect As System.Data.IDbCommand

        Try
            sQuery = New System.Text.StringBuilder(274)

            sQuery.Append("SELECT id_expediente , id_documento , Nombre_corto as Tipo_Trabajo  ")
            sQuery.Append("FROM baremacion_otrostrabajos inner join tipos_baremacion_otrostrabajos_idiomas on baremacion_otrostrabajos.id_trabajo=tipos_baremacion_otrostrabajos_idiomas.id_trabajo ")
            sQuery.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sQuery.Append("AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            sQuery.Append("AND id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma))

            ' As in the other builders, the text is only wrapped in a command here, and any SQL
            ' error appears only when the caller executes it.
            dbCmdSelect = Database.Item("DBCentral").NewCommand(sQuery.ToString)
        Catch ex As Exception
            If dbCmdSelect IsNot Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            sQuery = Nothing
        End Try

        Return dbCmdSelect

    End Function

End Module
