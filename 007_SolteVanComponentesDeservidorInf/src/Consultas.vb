' Builds the SELECT commands that other parts of the server use to read data from the DBCentral
' database, but does not run them. The data covers coefficients, modules, document and expediente
' data, colegiados, encargantes, representatives, addresses and XSL template paths. Each builder
' writes its SQL text into a StringBuilder, inlining its numeric or date-derived arguments as
' literals, passes the text to Database.Item("DBCentral").NewCommand and returns that IDbCommand
' for the caller to execute and dispose. The only shared state is the four private table-name
' constants, so the functions can be called in any order. On any exception a function logs it
' through Server.LogServer.SaveErrorInLogFile and throws Log.LogSavedException in its place.
Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports System.Text

''' <summary>
''' Clase auxiliar que genera las sentencias SQL de SELECT necesarias para diversos procesos.
''' </summary>
Friend Module Consultas

    ''' <summary>
    ''' Tabla a partir de la cual se recupera la información de los cuatrimestres de Coeficientes CA vigentes
    ''' </summary>
    Private Const TABLA_INTERVALOS_COEFICIENTES_CA_VIGENTES As String = "TIPOS_Baremacion_Coeficientes_CA_Anuales"

    ''' <summary>
    ''' Nueva tabla en la que se le tiene que mirar los coeficientes de actualización de direcciones
    ''' </summary>
    Private Const TABLA_COEFICIENTES_ACTUALIZACION_DIRECCION As String = "TIPOS_Baremacion_Coeficientes_Ca"

    ''' <summary>
    ''' Tabla a la que se le miran los códigos de los módulos vigentes
    ''' </summary>
    Private Const TABLA_MODULOS_MUNICIPIOS As String = "Tipos_baremacion_municipios_modulos"
    ''' <summary>
    ''' Tabla a la que se le miran los códigos de los Modulos
    ''' </summary>
    Private Const TABLA_MODULOS As String = "Tipos_Baremacion_Modulos"

    ''' <summary>
    ''' Crea un comando SQL que recupera coeficiente de actualizacion de direcciones ,de acuerdo a la fecha indicada.
    ''' </summary>
    ''' <param name="dtfechaentrada">Fecha a partir de la cual se recupera la información necesaria.</param>
    ''' <returns>Un objeto <see cref="IDbCommand" />.</returns>
    Public Function SqlSelectCoeficienteActualizacionDireccion(ByVal dtfechaentrada As DateTime) As IDbCommand
        ' Filters on the year of dtfechaentrada and on a period number from 1 to 4 derived from
        ' its month. It returns the ca column as text with two decimals, under the alias
        ' caactualizacion. The time of day plays no part.
        Dim idbcom As IDbCommand
        Dim anoentrada As Integer
        Dim cuatrimestreent As Integer
        Dim mesentrada As Integer
        Dim sqlBuilder As System.Text.StringBuilder

        Try


            anoentrada = dtfechaentrada.Year
            mesentrada = dtfechaentrada.Month

            ' Month is always in 1..12, so exactly one branch assigns cuatrimestreent: months 1–3
            ' give 1, 4–6 give 2, 7–9 give 3 and 10–12 give 4. For example, month 5 gives 2 and
            ' month 10 gives 4.
            If mesentrada <= 3 Then
                cuatrimestreent = 1
            ElseIf mesentrada > 3 And mesentrada <= 6 Then
                cuatrimestreent = 2
            ElseIf mesentrada > 6 And mesentrada <= 9 Then
                cuatrimestreent = 3

            ElseIf mesentrada > 9 Then
                cuatrimestreent = 4

            End If

            ' The capacity is only a sizing hint; the builder grows if the text turns out longer.
            sqlBuilder = New System.Text.StringBuilder(247)

            ' Format is evaluated by the database, so caactualizacion arrives as a string such as
            ' '1.25' rather than a number, and a caller that needs arithmetic must parse it.
            sqlBuilder.Append("SELECT format(ca,'0.00') as caactualizacion ")
            sqlBuilder.Append("FROM ")
            sqlBuilder.Append(TABLA_COEFICIENTES_ACTUALIZACION_DIRECCION.ToString())
            sqlBuilder.Append(" WHERE ( id_ano = ")
            ' The year and period integers are appended directly as text, producing for instance
            ' WHERE ( id_ano = 2010 ) AND ( id_cuatrimestre = 2 ).
            sqlBuilder.Append(anoentrada)
            sqlBuilder.Append(" ) AND ( id_cuatrimestre = ")
            sqlBuilder.Append(cuatrimestreent)
            sqlBuilder.Append(" ")
            sqlBuilder.Append(") ")

            ' Only the command object is created here; nothing reaches the database until the
            ' caller executes it, and the caller then owns the command and its disposal.
            idbcom = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString())


            Return idbcom

        Catch ex As Exception
            ' Any command already assigned is disposed, the original exception is logged, and a
            ' LogSavedException without it attached is thrown, so the original detail is found
            ' only in the log.
            If Not idbcom Is Nothing Then
                idbcom.Dispose()
                idbcom = Nothing
            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            ' Only drops the local reference; the returned command already holds the SQL text
            ' produced by ToString.
            sqlBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Crea un comando SQL que recupera el identificador de objeto unico workflow a partir del
    ''' identificador de documento y el identificador de expediente.
    ''' </summary>
    ''' <param name="iIdExpediente"> Identificador del expediente al que pertenece el documento.</param>
    ''' <param name="iIdDocumento">Identificador del documento a cuya información se hace referencia.</param>
    ''' <returns>Un objeto <see cref="IDbCommand" />.</returns>
    Public Function dbCmdSelectIdObjetoWorkFlow(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.IDbCommand
        ' Looks up the documentos row by the pair (id_expediente, id_documento). Both values pass
        ' through QueryLiteral.FromNumber, so they are written in the literal syntax of the
        ' DBCentral connection. An empty result means no document matches the pair.
        Dim IDBCom As System.Data.IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder

        Try

            sqlBuilder = New System.Text.StringBuilder(163)
            sqlBuilder.Append("SELECT Id_Objeto_Unico_WorkFlow ")
            sqlBuilder.Append("FROM documentos ")
            sqlBuilder.Append("WHERE id_expediente = ")
            sqlBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sqlBuilder.Append(" ")
            sqlBuilder.Append(" AND id_documento = ")
            sqlBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sqlBuilder.Append(" ")

            IDBCom = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            ' Retorna el comando creado
            Return IDBCom

        Catch ex As Exception
            If Not IDBCom Is Nothing Then
                IDBCom.Dispose()
                IDBCom = Nothing
            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Crea un objeto <i>IDbCommand</i> capaz de recuperar la información relativa a los datos técnicos
    ''' del documento indicado. Los datos se cargan en un DataTable.
    ''' </summary>
    ''' <param name="IdExpediente">Identificador del expediente al que pertenece el documento</param>
    ''' <param name="IdDocumento">Identificador del documento cuyos datos técnicos se van a recuperar</param>
    ''' <returns>Un objeto <i>IDbCommand</i>.</returns>
    Public Function dbCmdSelectDocumentoDatosTecnicos(ByVal IdExpediente As Integer, _
                                        ByVal IdDocumento As String) As IDbCommand
        ' IdDocumento arrives as a String and is converted with CDbl before being written as a
        ' numeric literal, so '7' becomes 7. Text that is not a number, such as 'A1', makes CDbl
        ' throw; that lands in the Catch, is logged and surfaces as LogSavedException.
        Dim IDBCom As IDbCommand
        Dim sqlBuilder As StringBuilder

        Try

            ' Crea la sentencia SQL
            sqlBuilder = New StringBuilder(183)
            ' PEM comes back as text using the pattern '###,###,##0.00', so 1234567.5 is rendered
            ' with grouping as 1,234,567.50 under the engine's separators. The other columns keep
            ' their stored types.
            sqlBuilder.Append("SELECT id_Expediente, id_Documento, format(PEM,'###,###,##0.00') as PEM, Numero_Viviendas, Numero_Viviendas_Afectadas, Superficie ")
            sqlBuilder.Append("FROM Documentos_DatosTecnicos ")
            sqlBuilder.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sqlBuilder.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdDocumento)))

            ' Crea el objeto IDbCommand
            IDBCom = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            ' Retorna el comando creado
            Return IDBCom

        Catch ex As Exception
            If Not IDBCom Is Nothing Then
                IDBCom.Dispose()
                IDBCom = Nothing
            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Crea un comando SQL que recuperar elCodigo modulo vigente  , de acuerdo a la fecha indicada.
    ''' </summary>
    ''' <param name="dtFechaEntrada">Fecha a partir de la cual se recupera la información necesaria.</param>
    ''' <returns>Un objeto <see cref="IDbCommand" />.</returns>
    Public Function sSqlSelectModuloVigente(ByVal dtFechaEntrada As DateTime) As IDbCommand
        ' Only the year of dtFechaEntrada is used, so any two dates in the same year produce
        ' identical commands.
        Dim anoentr As Integer

        Dim idbcom As IDbCommand

        Dim sqlBuilder As System.Text.StringBuilder

        Try

            sqlBuilder = New System.Text.StringBuilder(248)
            anoentr = dtFechaEntrada.Year
            ' TOP 1 has no ORDER BY, so it returns whichever matching joined row the engine yields
            ' first. When several rows share the year, the Id_Modulo/Modulo pair chosen is not
            ' fixed by this query.
            sqlBuilder.Append("SELECT top 1 t.Id_Modulo,t.Modulo  ")
            sqlBuilder.Append("FROM ")
            sqlBuilder.Append("Tipos_baremacion_municipios_modulos m,Tipos_Baremacion_Modulos t ")
            ' The comma-listed tables plus m.id_modulo = t.id_modulo act as an inner join, so a
            ' municipio-module row whose module has no Tipos_Baremacion_Modulos entry is not
            ' considered.
            sqlBuilder.Append(" WHERE m.id_modulo=t.id_modulo and ( id_ano = ")
            sqlBuilder.Append(anoentr)
            sqlBuilder.Append(" ) ")
            sqlBuilder.Append("")

            idbcom = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString())

            Return idbcom

        Catch ex As Exception
            If Not idbcom Is Nothing Then
                idbcom.Dispose()
                idbcom = Nothing
            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing

        End Try
    End Function

    ''' <summary>
    ''' For one workflow object, returns the document title, the municipality of each current
    ''' address, the name of the document's economic delegation and the module assigned to that
    ''' municipality for year iano. Addresses are reached through datos_objetos_domicilios, whose
    ''' id_objeto_con_domicilio is matched against documentos.id_expediente. The address therefore
    ''' belongs to the document's expediente, not to the document itself.
    ''' </summary>
    Public Function dbCmdSelectXMLDocumentoMunicipioModulo(ByVal iano As Integer, ByVal iObjetoUnico As Integer) As IDbCommand
        Dim iDBcommand As IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder
        Try

            sqlBuilder = New System.Text.StringBuilder(1225)
            sqlBuilder.Append("SELECT documentos.titulo , ded.id_municipio , datos_entidades_organismos.nombre ")
            sqlBuilder.Append("AS delegacion , tipos_baremacion_municipios_modulos.id_modulo , tipos_baremacion_modulos.id_codigoarea ")
            sqlBuilder.Append(", tipos_baremacion_modulos.modulo ")
            ' The nested parentheses group the joins pairwise; keep that grouping when adding a
            ' table so each ON clause applies to the intended pair.
            sqlBuilder.Append("FROM ( ( datos_domicilios AS ded ")
            sqlBuilder.Append("LEFT JOIN tipos_baremacion_municipios_modulos ON ded.id_municipio = ")
            sqlBuilder.Append("TIPOS_BAREMACION_MUNICIPIOS_MODULOS.ID_MUNICIPIO ) ")
            sqlBuilder.Append("INNER JOIN ( ( datos_objetos_domicilios AS deed ")
            sqlBuilder.Append("INNER JOIN documentos ON deed.id_objeto_con_domicilio = documentos.id_expediente ")
            sqlBuilder.Append(") ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_organismos ON documentos.id_delegacion_economica ")
            sqlBuilder.Append("= datos_entidades_organismos.id_entidad ) ON ded.id_domicilio = deed.id_domicilio ")
            sqlBuilder.Append(") ")
            ' The module join also matches the municipio-module id_ano to the module's ano, so a
            ' module definition from another year is not picked up for the municipality.
            sqlBuilder.Append("LEFT JOIN tipos_baremacion_modulos ON ( tipos_baremacion_municipios_modulos.id_modulo ")
            sqlBuilder.Append("= tipos_baremacion_modulos.id_modulo ) AND ( tipos_baremacion_municipios_modulos.id_ano ")
            sqlBuilder.Append("= tipos_baremacion_modulos.ano ) ")
            ' The WHERE tests on tipos_baremacion_municipios_modulos.id_ano and
            ' datos_entidades_organismos.id_tipo_organismo reject rows where those LEFT JOINs
            ' found nothing. So a municipality without a module for iano, or a delegation that is
            ' not of organism type 6, produces no row.
            sqlBuilder.Append("WHERE ( ( ( tipos_baremacion_municipios_modulos.id_ano ) = ")
            sqlBuilder.Append(iano)
            sqlBuilder.Append(" ) ")
            ' deed.fecha_final IS NULL keeps only address links that are still open; the
            ' id_domicilio equality repeats the join condition already used in the FROM.
            sqlBuilder.Append("AND ( ( deed.id_domicilio ) = [ded].[id_domicilio] ) AND ( ( deed.fecha_final ")
            ' The concatenation of 6 always yields the fixed text =6)), so the organism type is
            ' part of the query text rather than an argument.
            sqlBuilder.Append(") IS NULL ) AND ( ( datos_entidades_organismos.id_tipo_organismo ) =" & 6 & "))")
            sqlBuilder.Append(" AND ( ( documentos.id_objeto_unico_workflow ) = ")
            sqlBuilder.Append(iObjetoUnico)
            sqlBuilder.Append(" ")
            sqlBuilder.Append(") ) ; ")

            iDBcommand = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString())

            Return iDBcommand

        Catch ex As Exception

            If Not iDBcommand Is Nothing Then
                iDBcommand.Dispose()
                iDBcommand = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException

        Finally
            sqlBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Crea un comando SQL que recupera el coeficiente de actualizacion te de acuerdo a la fecha indicada.
    ''' </summary>
    ''' <param name="dtFechaEntrada">Fecha a partir de la cual se recupera la información necesaria.</param>
    ''' <returns>Un objeto <see cref="IDbCommand" />.</returns>
    Public Function sSqlSelectCoeficienteActualizacionVigente(ByVal dtFechaEntrada As DateTime) As IDbCommand
        ' Unlike SqlSelectCoeficienteActualizacionDireccion, which filters on year and period,
        ' this reads TIPOS_Baremacion_Coeficientes_CA_Anuales and filters on ID_ANO alone. It
        ' returns every stored row for that year. Year() and CStr turn a date in year 2011 into
        ' WHERE ID_ANO=2011.
        Dim anoentr As Integer

        Dim idbcom As IDbCommand


        Dim sqlBuilder As System.Text.StringBuilder

        Try

            anoentr = Year(dtFechaEntrada)
            sqlBuilder = New System.Text.StringBuilder(588)

            ' CA is returned as two-decimal text under the same name as the stored column, so
            ' readers get a string, not a number.
            sqlBuilder.Append("SELECT format(CA,'0.00') as CA FROM ")
            sqlBuilder.Append(TABLA_INTERVALOS_COEFICIENTES_CA_VIGENTES.ToString)
            sqlBuilder.Append(" WHERE ID_ANO=" + CStr(anoentr))

            idbcom = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString())


            Return idbcom


        Catch ex As Exception

            If Not idbcom Is Nothing Then
                idbcom.Dispose()
                idbcom = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException

        Finally
            sqlBuilder = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Resolves the XSL template path for one template type, language and group: the template must
    ''' have a language row for iIdIdioma and belong to group iIdTipoGrupo. The arguments are
    ''' written in a different order from the signature (language, then group, then iIdtipoInforme
    ''' as the template id). Swapping positional arguments at a call site still yields valid SQL,
    ''' but a different lookup.
    ''' </summary>
    Public Function dbCmdSelectRutaInformeidiomaGrupo(ByVal iIdtipoInforme As Integer, ByVal iIdIdioma As Integer, ByVal iIdTipoGrupo As Integer) As System.Data.IDbCommand
        Dim IDBCom As System.Data.IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder

        Try

            sqlBuilder = New System.Text.StringBuilder(755)

            sqlBuilder.Append("SELECT tipos_plantillas_xsl_idiomas.ruta AS ruta ")
            sqlBuilder.Append("FROM ( tipos_plantillas_xsl ")
            ' Both joins are INNER, so no row comes back when the template lacks a row for the
            ' language or its group row is missing.
            sqlBuilder.Append("INNER JOIN tipos_plantillas_xsl_idiomas ON tipos_plantillas_xsl.id_tipo_plantilla_xsl ")
            sqlBuilder.Append("= tipos_plantillas_xsl_idiomas.id_tipo_plantilla_xsl ) ")
            sqlBuilder.Append("INNER JOIN tipos_plantillas_xsl_grupos ON tipos_plantillas_xsl.id_tipo_grupo_plantilla_xsl ")
            sqlBuilder.Append("= tipos_plantillas_xsl_grupos.id_tipo_grupo_plantilla_xsl ")
            sqlBuilder.Append("WHERE ( ( ( tipos_plantillas_xsl_idiomas.id_idioma ) = ")
            sqlBuilder.Append(iIdIdioma)
            sqlBuilder.Append(" ")
            sqlBuilder.Append(") AND ( ( tipos_plantillas_xsl_grupos.id_tipo_grupo_plantilla_xsl ) ")
            sqlBuilder.Append("= ")
            sqlBuilder.Append(iIdTipoGrupo)
            sqlBuilder.Append(" ) AND ( ( tipos_plantillas_xsl_idiomas.id_tipo_plantilla_xsl ")
            sqlBuilder.Append(") = ")
            sqlBuilder.Append(iIdtipoInforme)
            sqlBuilder.Append(" ) ) ; ")

            IDBCom = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)


            ' Retorna el comando creado
            Return IDBCom

        Catch ex As Exception
            If Not IDBCom Is Nothing Then
                IDBCom.Dispose()
                IDBCom = Nothing

            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing

        End Try


    End Function

    ''' <summary>
    ''' Builds the situation of the expediente that owns the document: a one-line address, postal
    ''' code, municipality name, document title and visado date as text. All names are taken in
    ''' language 1.
    ''' </summary>
    Public Function dbCmdSelectXMLSituacionDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.IDbCommand
        Dim iDBcommand As IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder

        Try


            sqlBuilder = New System.Text.StringBuilder(963)

            ' Each address part is replaced by '' when Null and the parts are joined with spaces,
            ' then '. ' and the municipality name are added. For calle 'Real', numero '5', piso
            ' Null and municipality 'Vila' the result is 'Real 5 . Vila'.
            sqlBuilder.Append("SELECT iif ( isnull ( ded.calle ) , '' , ded.calle ) +' '+IIF ( isnull ")
            sqlBuilder.Append("( ded.numero ) , '' , ded.numero ) +' '+IIF ( isnull ( ded.piso ) , '' ")
            sqlBuilder.Append(", ded.piso ) ")
            sqlBuilder.Append("+'. '+TAGI_MUN.NOMBRE AS direccion , ded.codigo_postal AS cp , tagi_mun.nombre ")
            ' A Null fecha_visado becomes a single space, not an empty string. Otherwise the named
            ' format Long Date is applied, so the text follows the engine's regional settings.
            sqlBuilder.Append("AS municipio , documentos.titulo , iif ( isnull ( documentos.fecha_visado ")
            sqlBuilder.Append(") , ' ' , format(documentos.fecha_visado,'Long Date')) AS fecha_visado ")
            ' tagi_mun and tagi_loc are comma-listed and tied to the address only in the WHERE,
            ' which makes them required: an address whose municipality or locality has no name row
            ' in language 1 yields no row. tagi_loc contributes no column and acts only as that
            ' filter.
            sqlBuilder.Append("FROM tipos_areas_geograficas_idiomas AS tagi_mun , tipos_areas_geograficas_idiomas ")
            sqlBuilder.Append("AS tagi_loc , datos_domicilios AS ded ")
            sqlBuilder.Append("INNER JOIN ( datos_objetos_domicilios AS deed ")
            sqlBuilder.Append("INNER JOIN documentos ON deed.id_objeto_con_domicilio = documentos.id_expediente ")
            sqlBuilder.Append(") ON ded.id_domicilio = deed.id_domicilio ")
            sqlBuilder.Append("WHERE ( ( ( deed.id_domicilio ) = [ded].[id_domicilio] ) AND ( ")
            sqlBuilder.Append("( deed.fecha_final ) IS NULL ) AND ( ( tagi_mun.id_area ) = [ded].[id_municipio] ")
            sqlBuilder.Append(") AND ( ( tagi_loc.id_area ) = [ded].[id_localidad] ) AND ( ( tagi_mun.id_idioma ")
            sqlBuilder.Append(") = 1 ) AND ( ( tagi_loc.id_idioma ) = 1 ) ")
            ' Both the expediente and the document filter apply; an expediente with several open
            ' address links returns one row per address.
            sqlBuilder.Append(" AND ( ( documentos.id_expediente ")
            sqlBuilder.Append(") = ")
            sqlBuilder.Append(iIdExpediente)
            sqlBuilder.Append(" ) )  ")
            sqlBuilder.Append(" AND ( ( documentos.id_documento ")
            sqlBuilder.Append(") = ")
            sqlBuilder.Append(iIdDocumento)
            sqlBuilder.Append(" )  ; ")

            iDBcommand = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            Return iDBcommand

        Catch ex As Exception
            If Not iDBcommand Is Nothing Then
                iDBcommand.Dispose()
                iDBcommand = Nothing

            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Crea un comando SQL que recupera el identificador de documento a partir del
    ''' identificador de objeto único
    ''' </summary>
    ''' <param name="iIdObjetoUnico"> Identificador de objeto único workflow.</param>
    ''' <returns>Un objeto <see cref="IDbCommand" />.</returns>
    Public Function dbCmdSelectIdDocumento(ByVal iIdObjetoUnico As Integer) As System.Data.IDbCommand
        ' Returns id_documento for every documentos row whose workflow object id is
        ' iIdObjetoUnico. Together with dbCmdSelectIdExpediente it gives back the (expediente,
        ' documento) pair that dbCmdSelectIdObjetoWorkFlow takes.
        Dim IDBCom As System.Data.IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder

        Try

            sqlBuilder = New System.Text.StringBuilder(152)
            sqlBuilder.Append("SELECT id_documento from documentos ")
            sqlBuilder.Append("WHERE id_objeto_unico_workflow = ")
            sqlBuilder.Append(iIdObjetoUnico)
            sqlBuilder.Append(" ")

            IDBCom = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            Return IDBCom

        Catch ex As Exception
            If Not IDBCom Is Nothing Then
                IDBCom.Dispose()
                IDBCom = Nothing

            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Crea un comando SQL que recupera el identificador de expediente a partir del
    ''' identificador de objeto único
    ''' </summary>
    ''' <param name="iIdObjetoUnico"> Identificador de objeto único workflow.</param>
    ''' <returns>Un objeto <see cref="IDbCommand" />.</returns>
    Public Function dbCmdSelectIdExpediente(ByVal iIdObjetoUnico As Integer) As System.Data.IDbCommand
        ' Same lookup as dbCmdSelectIdDocumento but returning id_expediente; no row means no
        ' document carries that workflow object id.
        Dim IDBCom As System.Data.IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder

        Try

            sqlBuilder = New System.Text.StringBuilder(153)
            sqlBuilder.Append("SELECT id_expediente from documentos ")
            sqlBuilder.Append("WHERE id_objeto_unico_workflow = ")
            sqlBuilder.Append(iIdObjetoUnico)
            sqlBuilder.Append(" ")

            IDBCom = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            ' Retorna el comando creado
            Return IDBCom

        Catch ex As Exception
            If Not IDBCom Is Nothing Then
                IDBCom.Dispose()
                IDBCom = Nothing

            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Lists the colegiados of a document with each function they hold in it, restricted to the
    ''' function ids in the IN list below. Up to the WHERE, the query text is the same as in
    ''' dbCmdSelectXMLColegiadosAutores and the four-argument dbCmdSelectXMLColegiadosDeDocumento. A
    ''' change to the SELECT or joins therefore has to be repeated in all three to keep their rows
    ''' alike.
    ''' </summary>
    Public Function dbCmdSelectXMLColegiadosDirectores(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim iDBCommand As IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder

        Try


            sqlBuilder = New System.Text.StringBuilder(1082)
            ' The person's name is apellido1 + ' ' + apellido2 + ', ' + nombre, so 'A', 'B', 'C'
            ' give 'A B, C'. Because + yields Null when any operand is Null, a person missing any
            ' of the three parts falls back to datos_entidades_organismos.nombre. So does an
            ' entity with no person row.
            sqlBuilder.Append("SELECT arq_colegiados.id_colegiado_actual, Iif(IsNull(datos_entidades_personas.apellido1 + ")
            sqlBuilder.Append("' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre)")
            sqlBuilder.Append(",datos_entidades_organismos.nombre,")
            sqlBuilder.Append("datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre) as nombre")
            sqlBuilder.Append(", documentos_colegiados.porcentaje, documentos_colegiados_funciones.id_funcion")
            ' porcentaje and id_gestion_cobro come from documentos_colegiados, so a colegiado
            ' holding several functions repeats them on each function row.
            sqlBuilder.Append(", tipos_documentos_funciones_colegiados.Codigo as funcion, documentos_colegiados.id_gestion_cobro , arq_colegiados.Id_Entidad as id_entidad")
            sqlBuilder.Append(" FROM (((((documentos ")
            sqlBuilder.Append("INNER JOIN documentos_colegiados ON ((documentos.id_expediente ")
            sqlBuilder.Append("= documentos_colegiados.id_expediente) AND (documentos.id_documento ")
            sqlBuilder.Append("= documentos_colegiados.id_documento))) ")
            sqlBuilder.Append("INNER JOIN arq_colegiados ON documentos_colegiados.id_colegiado ")
            sqlBuilder.Append("= arq_colegiados.id_colegiado) ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_personas ON arq_colegiados.id_entidad ")
            sqlBuilder.Append("= datos_entidades_personas.id_entidad) ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_organismos ON arq_colegiados.id_entidad ")
            sqlBuilder.Append("= datos_entidades_organismos.id_entidad) ")
            ' documentos_colegiados_funciones is joined only on id_colegiado. Its expediente and
            ' document are matched to the document in the WHERE, which keeps functions the
            ' colegiado holds in other documents out.
            sqlBuilder.Append("INNER JOIN documentos_colegiados_funciones ON (documentos_colegiados_funciones.id_colegiado ")
            sqlBuilder.Append("= arq_colegiados.id_colegiado )) ")
            sqlBuilder.Append("INNER JOIN TIPOS_documentos_funciones_colegiados ON documentos_colegiados_funciones.id_funcion ")
            sqlBuilder.Append("= TIPOS_documentos_funciones_colegiados.id_funcion ")
            sqlBuilder.Append("WHERE documentos.id_documento = ")
            sqlBuilder.Append(iIdDocumento)
            sqlBuilder.Append(" AND documentos.id_expediente = ")
            sqlBuilder.Append(iIdExpediente)
            sqlBuilder.Append(" AND (documentos.id_documento = documentos_colegiados_funciones.id_documento)")
            sqlBuilder.Append(" AND (documentos.id_expediente = documentos_colegiados_funciones.id_expediente)")
            ' Only function ids in this list are returned; a colegiado whose functions in the
            ' document all fall outside it does not appear at all.
            sqlBuilder.Append(" AND ( ( documentos_colegiados_funciones.id_funcion ) IN ( 0 , 2 ")
            sqlBuilder.Append(", 7 , 8 , 9 , 10 , 11 , 12 , 13 , 14 , 15 , 16 , 17 , 24 ) )  ; ")


            iDBCommand = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            Return iDBCommand

        Catch ex As Exception
            If Not iDBCommand Is Nothing Then
                iDBCommand.Dispose()
                iDBCommand = Nothing

            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing

        End Try


    End Function

    ''' <summary>
    ''' Same query as dbCmdSelectXMLColegiadosDirectores except for the id_funcion list. Ids 0 and 7
    ''' to 17 appear in both lists, so a colegiado holding one of them is returned by both
    ''' functions.
    ''' </summary>
    Public Function dbCmdSelectXMLColegiadosAutores(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim iDBCommand As IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder

        Try

            sqlBuilder = New System.Text.StringBuilder(986)
            sqlBuilder.Append("SELECT arq_colegiados.id_colegiado_actual, Iif(IsNull(datos_entidades_personas.apellido1 + ")
            sqlBuilder.Append("' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre)")
            sqlBuilder.Append(",datos_entidades_organismos.nombre,")
            sqlBuilder.Append("datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre) as nombre")
            sqlBuilder.Append(", documentos_colegiados.porcentaje, documentos_colegiados_funciones.id_funcion")
            sqlBuilder.Append(", tipos_documentos_funciones_colegiados.Codigo as funcion, documentos_colegiados.id_gestion_cobro , arq_colegiados.Id_Entidad as id_entidad")
            sqlBuilder.Append(" FROM (((((documentos ")
            sqlBuilder.Append("INNER JOIN documentos_colegiados ON ((documentos.id_expediente ")
            sqlBuilder.Append("= documentos_colegiados.id_expediente) AND (documentos.id_documento ")
            sqlBuilder.Append("= documentos_colegiados.id_documento))) ")
            sqlBuilder.Append("INNER JOIN arq_colegiados ON documentos_colegiados.id_colegiado ")
            sqlBuilder.Append("= arq_colegiados.id_colegiado) ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_personas ON arq_colegiados.id_entidad ")
            sqlBuilder.Append("= datos_entidades_personas.id_entidad) ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_organismos ON arq_colegiados.id_entidad ")
            sqlBuilder.Append("= datos_entidades_organismos.id_entidad) ")
            sqlBuilder.Append("INNER JOIN documentos_colegiados_funciones ON (documentos_colegiados_funciones.id_colegiado ")
            sqlBuilder.Append("= arq_colegiados.id_colegiado )) ")
            sqlBuilder.Append("INNER JOIN TIPOS_documentos_funciones_colegiados ON documentos_colegiados_funciones.id_funcion ")
            sqlBuilder.Append("= TIPOS_documentos_funciones_colegiados.id_funcion ")
            sqlBuilder.Append("WHERE documentos.id_documento = ")
            sqlBuilder.Append(iIdDocumento)
            sqlBuilder.Append(" AND documentos.id_expediente = ")
            sqlBuilder.Append(iIdExpediente)
            sqlBuilder.Append(" AND (documentos.id_documento = documentos_colegiados_funciones.id_documento)")
            sqlBuilder.Append(" AND (documentos.id_expediente = documentos_colegiados_funciones.id_expediente)")
            ' Compared with the directores list, this one has 1 and 19 to 23 where that one has 2
            ' and 24.
            sqlBuilder.Append(" AND ( ( documentos_colegiados_funciones.id_funcion ) IN ( 0 , 1 ")
            sqlBuilder.Append(", 7 , 8 , 9 , 10 , 11 , 12 , 13 , 14 , 15 , 16 , 17 , 19 , 20 , 21 , 22 ")
            sqlBuilder.Append(", 23 ) )  ; ")


            iDBCommand = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            Return iDBCommand

        Catch ex As Exception
            If Not iDBCommand Is Nothing Then
                iDBCommand.Dispose()
                iDBCommand = Nothing
            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing

        End Try
    End Function
    ''' <summary>
    ''' Returns one row with two text totals for the document: the sum over its surfaces of ct × cu
    ''' × superficie × modulo, and the sum of superficie.
    ''' </summary>
    Public Function dbCmdSelectXMLPMBSuperficie(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim iDBCommand As IDbCommand
        Dim sqlBulder As System.Text.StringBuilder

        Try

            sqlBulder = New System.Text.StringBuilder(1175)
            ' For two surfaces with ct 1.2, cu 1.0, superficie 100, modulo 500 and ct 1.0, cu 0.8,
            ' superficie 50, modulo 500, presupuestototal is 60000 + 20000 = 80000 → '80,000.00'.
            ' superficietotal is 150 → '150.00'.
            sqlBulder.Append("SELECT format ( sum ( [ct]*[cu]*[superficie]*[modulo] ) , '#,##0.00' ")
            sqlBulder.Append(") AS presupuestototal , format ( sum ( [superficie] ) , '#,##0.00' ")
            sqlBulder.Append(") AS superficietotal ")
            ' baremacion is INNER JOINed here but LEFT JOINed in
            ' dbCmdSelectXMLPresupuestoReferencia, so a surface without a baremacion row is listed
            ' there but left out of these totals.
            sqlBulder.Append("FROM ( ( ( documentos_superficies_baremar ")
            sqlBulder.Append("INNER JOIN baremacion ON ( documentos_superficies_baremar.id_expediente ")
            sqlBulder.Append("= baremacion.id_expediente ) AND ( documentos_superficies_baremar.id_documento ")
            sqlBulder.Append("= baremacion.id_documento ) ) ")
            ' The same coefficient table is joined twice under two aliases: tbcuv_cu through
            ' id_coeficiente_uso_cu and tbcuv_ct through id_coeficiente_uso_ct, so each surface
            ' gets its two coefficient descriptions separately.
            sqlBulder.Append("LEFT JOIN tipos_baremacion_coeficientes_uso_valores_idiomas AS tbcuv_cu ")
            sqlBulder.Append("ON documentos_superficies_baremar.id_coeficiente_uso_cu = tbcuv_cu.id_coeficiente_uso ")
            sqlBulder.Append(") ")
            sqlBulder.Append("LEFT JOIN tipos_baremacion_coeficientes_uso_valores_idiomas AS tbcuv_ct ")
            sqlBulder.Append("ON documentos_superficies_baremar.id_coeficiente_uso_ct = tbcuv_ct.id_coeficiente_uso ")
            sqlBulder.Append(") ")
            sqlBulder.Append("LEFT JOIN tipos_baremacion_modulos ON baremacion.id_modulo = tipos_baremacion_modulos.id_modulo ")
            sqlBulder.Append("WHERE ( ( ( documentos_superficies_baremar.id_expediente ) = ")
            sqlBulder.Append(iIdExpediente)
            sqlBulder.Append(" ")
            sqlBulder.Append(") AND ( ( documentos_superficies_baremar.id_documento ) = ")
            sqlBulder.Append(iIdDocumento)
            sqlBulder.Append(" ")
            ' These tests on both aliases' id_tipo_coeficiente_uso (1 for tbcuv_ct, 2 for
            ' tbcuv_cu) and id_idioma make those LEFT JOINs required: a surface lacking either
            ' coefficient row in that language is excluded. With no surfaces left, the aggregate
            ' still returns one row, built from a Null SUM.
            sqlBulder.Append(") AND ( ( tbcuv_ct.id_tipo_coeficiente_uso ) = 1 ) AND ( ( tbcuv_cu.id_tipo_coeficiente_uso ")
            sqlBulder.Append(") = 2 ) AND ( ( tbcuv_ct.id_idioma ) = 2 ) AND ( ( tbcuv_cu.id_idioma ")
            sqlBulder.Append(") = 2 ) ) ; ")

            iDBCommand = Database.Item("DBCentral").NewCommand(sqlBulder.ToString)

            Return iDBCommand

        Catch ex As Exception
            If Not iDBCommand Is Nothing Then
                iDBCommand.Dispose()
                iDBCommand = Nothing


            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBulder = Nothing

        End Try



    End Function
    ''' <summary>
    ''' Lists each surface of the document on its own row, ordered by planta, with coefficients,
    ''' module, surface and partial budget as formatted text. It is the per-row breakdown behind the
    ''' totals of dbCmdSelectXMLPMBSuperficie.
    ''' </summary>
    Public Function dbCmdSelectXMLPresupuestoReferencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim iDBcommand As IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder


        Try


            sqlBuilder = New System.Text.StringBuilder(1394)

            ' FromString writes the pattern 0.00 as a string literal in the connection's syntax;
            ' the other patterns in this query are written as quoted literals directly with the
            ' same effect.
            sqlBuilder.Append("SELECT format ( [ct] , " & Database.Item("DBCentral").QueryLiteral.FromString("0.00") & " ")
            sqlBuilder.Append(") AS coeft , format ( [modulo] , '#,##0.00' ) AS mb , tbcuv_ct.nombre ")
            sqlBuilder.Append("AS descripcion_ct , tbcuv_cu.nombre AS descripcion_cu , format ( [superficie] ")
            ' For ct 1.2, cu 0.9, superficie 80 and modulo 600 the row gives coeft '1.20', coefu
            ' '0.90' and sup '80.00'. It also gives mc = 1.2 × 0.9 × 80 = 86.4 → '86.40' and
            ' PRESUPUESTOPARCIAL = 86.4 × 600 = 51840 → '51,840.00'.
            sqlBuilder.Append(", '#,###,##0.00' ) AS sup , format ( ( [ct]*[cu]*[superficie] ) , '#,###")
            sqlBuilder.Append(",##0.00' ) AS mc , format ( ( [ct]*[cu]*[superficie]*[modulo] ) , '#,##0.00' ) AS ")
            sqlBuilder.Append("PRESUPUESTOPARCIAL , documentos_superficies_baremar.planta , format ")
            sqlBuilder.Append("( [cu] , " & Database.Item("DBCentral").QueryLiteral.FromString("0.00") & " ")
            sqlBuilder.Append(") AS coefu ")
            sqlBuilder.Append("FROM ( ( ( documentos_superficies_baremar ")
            sqlBuilder.Append("LEFT JOIN baremacion ON ( documentos_superficies_baremar.id_expediente ")
            sqlBuilder.Append("= baremacion.id_expediente ) AND ( documentos_superficies_baremar.id_documento ")
            sqlBuilder.Append("= baremacion.id_documento ) ) ")
            sqlBuilder.Append("LEFT JOIN tipos_baremacion_coeficientes_uso_valores_idiomas AS tbcuv_cu ")
            sqlBuilder.Append("ON documentos_superficies_baremar.id_coeficiente_uso_cu = tbcuv_cu.id_coeficiente_uso ")
            sqlBuilder.Append(") ")
            sqlBuilder.Append("LEFT JOIN tipos_baremacion_coeficientes_uso_valores_idiomas AS tbcuv_ct ")
            sqlBuilder.Append("ON documentos_superficies_baremar.id_coeficiente_uso_ct = tbcuv_ct.id_coeficiente_uso ")
            sqlBuilder.Append(") ")
            sqlBuilder.Append("LEFT JOIN tipos_baremacion_modulos ON baremacion.id_modulo = tipos_baremacion_modulos.id_modulo ")
            sqlBuilder.Append("WHERE ( ( ( documentos_superficies_baremar.id_expediente ) = ")
            sqlBuilder.Append(iIdExpediente)
            sqlBuilder.Append(" ")
            sqlBuilder.Append(") AND ( ( documentos_superficies_baremar.id_documento ) = ")
            sqlBuilder.Append(iIdDocumento)
            sqlBuilder.Append(" ")
            sqlBuilder.Append(") AND ( ( tbcuv_ct.id_tipo_coeficiente_uso ) = 1 ) AND ( ( tbcuv_cu.id_tipo_coeficiente_uso ")
            sqlBuilder.Append(") = 2 ) AND ( ( tbcuv_ct.id_idioma ) = 2 ) AND ( ( tbcuv_cu.id_idioma ")
            ' Rows come back ordered by the stored planta; the numeric columns are text, so a
            ' caller adding PRESUPUESTOPARCIAL values must parse them first.
            sqlBuilder.Append(") = 2 ) )  order by documentos_superficies_baremar.planta ; ")

            iDBcommand = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            Return iDBcommand

        Catch ex As Exception

            If Not iDBcommand Is Nothing Then
                iDBcommand.Dispose()
                iDBcommand = Nothing

            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Lists each encargante of the document with a display name, a one-line address, NIF, postal
    ''' code and municipality name. Every join from documentos_encargantes is LEFT, so an encargante
    ''' with no address, person or organism row still appears, with ' ' in the missing parts.
    ''' </summary>
    Public Function dbCmdSelectXMLEncargantesDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim idbCommand As IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder

        Try

            sqlBuilder = New System.Text.StringBuilder(1533)
            ' When personas.nombre is Null the name is the organism's name, or ' ' if that is Null
            ' too. Otherwise nombre, apellido1 and apellido2 are joined by spaces with ' ' for a
            ' Null surname, so 'Ana' with no surnames gives 'Ana' plus four spaces.
            sqlBuilder.Append("SELECT DISTINCT datos_entidades_entidades.id_entidad , iif ( isnull ( ")
            sqlBuilder.Append("[PERSONAS].[NOMBRE] ) , iif ( isnull ( [organismos].[nombre] ) , ' ")
            sqlBuilder.Append("' , [organismos].[nombre] ) , iif ( isnull ( [personas].[nombre] ) , ")
            sqlBuilder.Append("' ' , [personas].[nombre] ) +' '+IIF ( isnull ( [personas].[apellido1] ")
            sqlBuilder.Append(") , ' ' , [personas].[apellido1] ) +' '+IIF ( isnull ( [personas].[apellido2] ")
            ' The address adds ' , ' before numero and piso and '. ( name ) ' for the
            ' municipality. Calle 'Real', numero '5', piso Null and municipality 'Vila' give 'Real
            ' , 5 . ( Vila ) '.
            sqlBuilder.Append(") , ' ' , [personas].[apellido2] ) ) AS nombre , iif ( isnull ( [calle] ")
            sqlBuilder.Append(") , ' ' , [calle] ) +iif ( isnull ( [numero] ) , ' ' , ' , '+[NUMERO] ")
            sqlBuilder.Append(") +iif ( isnull ( [piso] ) , ' ' , ' , '+[PISO] ) +iif ( isnull ( [tagi].[nombre] ")
            sqlBuilder.Append(") , ' ' , '. ( '+[TAGI].[NOMBRE]+' ) ' ) AS direccion , datos_entidades_entidades.nif ")
            sqlBuilder.Append(", codigo_postal AS cp ")
            sqlBuilder.Append(", tagi.nombre AS municipio  ")
            sqlBuilder.Append("FROM ( ( documentos_encargantes ")
            sqlBuilder.Append("LEFT JOIN ( ( ( datos_entidades_entidades ")
            sqlBuilder.Append("LEFT JOIN datos_objetos_domicilios ON datos_entidades_entidades.id_entidad ")
            sqlBuilder.Append("= datos_objetos_domicilios.id_objeto_con_domicilio ) ")
            sqlBuilder.Append("LEFT JOIN datos_domicilios ON datos_objetos_domicilios.id_domicilio = ")
            sqlBuilder.Append("datos_domicilios.id_domicilio ) ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_organismos AS organismos ON datos_entidades_entidades.id_entidad ")
            sqlBuilder.Append("= organismos.id_entidad ) ON documentos_encargantes.id_encargante ")
            sqlBuilder.Append("= datos_entidades_entidades.id_entidad ) ")
            ' tagi is not filtered by language here, and DISTINCT removes only identical rows. An
            ' entity whose municipality has names in several languages, or that has several
            ' addresses, yields several rows.
            sqlBuilder.Append("LEFT JOIN tipos_areas_geograficas_idiomas AS tagi ON datos_domicilios.id_municipio ")
            sqlBuilder.Append("= tagi.id_area ) ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_personas AS personas ON datos_entidades_entidades.id_entidad ")
            sqlBuilder.Append("= personas.id_entidad ")
            sqlBuilder.Append("WHERE (  ( ( documentos_encargantes.id_expediente ")
            sqlBuilder.Append(") = ")
            sqlBuilder.Append(iIdExpediente)
            sqlBuilder.Append(" ) AND ( ( documentos_encargantes.id_documento ) ")
            sqlBuilder.Append("= ")
            sqlBuilder.Append(iIdDocumento)
            sqlBuilder.Append(" ) ) ; ")

            idbCommand = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            Return idbCommand

        Catch ex As Exception
            If Not idbCommand Is Nothing Then
                idbCommand.Dispose()
                idbCommand = Nothing

            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Returns at most one row with the entity's NIF and one of its telephone numbers. An entity
    ''' with no telephone still gives a row with a Null telefono, and an unknown iIdEntidad gives
    ''' none. Without ORDER BY, which telephone TOP 1 takes among several is not fixed by the query.
    ''' </summary>
    Public Function dbCmdSelectXMLTelefonoEntidad(ByVal iIdEntidad As Integer) As IDbCommand
        Dim idbCommand As IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder

        Try


            sqlBuilder = New System.Text.StringBuilder(476)
            sqlBuilder.Append("SELECT TOP 1 datos_entidades_telefonos.telefono, datos_entidades_entidades.nif  ")
            sqlBuilder.Append("FROM datos_entidades_entidades ")
            ' The link table and the telephone table are joined inside the parentheses first and
            ' then attached to the entity, so a link without a telephone row does not remove the
            ' entity.
            sqlBuilder.Append("LEFT JOIN ( datos_entidades_entidades_telefonos ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_telefonos ON datos_entidades_entidades_telefonos.id_telefono ")
            sqlBuilder.Append("= datos_entidades_telefonos.id_telefono ) ON datos_entidades_entidades.id_entidad ")
            sqlBuilder.Append("= datos_entidades_entidades_telefonos.id_entidad ")
            sqlBuilder.Append("WHERE ( ( ( datos_entidades_entidades.id_entidad ) = ")
            sqlBuilder.Append(iIdEntidad)
            sqlBuilder.Append(" ) ")
            sqlBuilder.Append(") ; ")

            idbCommand = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            Return idbCommand

        Catch ex As Exception
            If Not idbCommand Is Nothing Then
                idbCommand.Dispose()
                idbCommand = Nothing
            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lists the representatives recorded for the document with name (nome), street line (rua), NIF
    ''' and postal code. It also returns both the representative and encargante ids, so a caller can
    ''' pair each row with an encargante from dbCmdSelectXMLEncargantesDeDocumento.
    ''' </summary>
    Public Function dbCmdSelectXMLDocumentosRepresentantes(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim idbCommand As IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder

        Try
            sqlBuilder = New System.Text.StringBuilder(1538)

            ' The name is built as in dbCmdSelectXMLEncargantesDeDocumento. The street line leaves
            ' the municipality out, so calle 'Real', numero '5', piso Null give 'Real , 5 '.
            sqlBuilder.Append("SELECT DISTINCT iif ( isnull ( personas.nombre ) , iif ( isnull ( organismos.nombre ")
            sqlBuilder.Append(") , ' ' , organismos.nombre ) , iif ( isnull ( personas.nombre ) , ")
            sqlBuilder.Append("' ' , personas.nombre ) +' '+IIF ( isnull ( personas.apellido1 ) , ' ")
            sqlBuilder.Append("' , personas.apellido1 ) +' '+IIF ( isnull ( personas.apellido2 ) , ")
            sqlBuilder.Append("' ' , personas.apellido2 ) ) AS nome , iif ( isnull ( [calle] ) , ")
            sqlBuilder.Append("' ' , [calle] ) +iif ( isnull ( [numero] ) , ' ' , ' , '+[NUMERO] ) ")
            sqlBuilder.Append("+IIF ( isnull ( [piso] ) , ' ' , ' , '+[PISO] ) AS rua , datos_entidades_entidades.nif ")
            sqlBuilder.Append(", datos_domicilios.codigo_postal AS cp , encargantes_representantes.id_representante ")
            sqlBuilder.Append(", encargantes_representantes.id_encargante ")
            sqlBuilder.Append("FROM encargantes_representantes ")
            sqlBuilder.Append("LEFT JOIN ( ( ( ( ( datos_entidades_entidades ")
            sqlBuilder.Append("LEFT JOIN datos_objetos_domicilios ON datos_entidades_entidades.id_entidad ")
            sqlBuilder.Append("= datos_objetos_domicilios.id_objeto_con_domicilio ) ")
            sqlBuilder.Append("LEFT JOIN datos_domicilios ON datos_objetos_domicilios.id_domicilio = ")
            sqlBuilder.Append("datos_domicilios.id_domicilio ) ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_organismos AS organismos ON datos_entidades_entidades.id_entidad ")
            sqlBuilder.Append("= organismos.id_entidad ) ")
            sqlBuilder.Append("LEFT JOIN tipos_areas_geograficas_idiomas AS tagi ON datos_domicilios.id_municipio ")
            sqlBuilder.Append("= tagi.id_area ) ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_personas AS personas ON datos_entidades_entidades.id_entidad ")
            sqlBuilder.Append("= personas.id_entidad ) ON encargantes_representantes.id_representante ")
            sqlBuilder.Append("= datos_entidades_entidades.id_entidad ")
            ' tagi.id_idioma = 2 in the WHERE excludes a representative with no address, or whose
            ' municipality has no name row in language 2, even though the joins are LEFT. Address
            ' links are not filtered on fecha_final here.
            sqlBuilder.Append("WHERE ( ( ( tagi.id_idioma ) = 2 ) AND ( ( encargantes_representantes.id_expediente ")
            sqlBuilder.Append(") = ")
            sqlBuilder.Append(iIdExpediente)
            sqlBuilder.Append(" ) AND ( ( encargantes_representantes.id_documento ")
            sqlBuilder.Append(") = ")
            sqlBuilder.Append(iIdDocumento)
            sqlBuilder.Append(" ) ) ; ")

            idbCommand = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            Return idbCommand


        Catch ex As Exception
            If Not idbCommand Is Nothing Then
                idbCommand.Dispose()
                idbCommand = Nothing
            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Extends the encargante listing with municipality, locality and province names, all in
    ''' language 2. The province is the name of the municipality's parent area (id_padre_area in
    ''' tipos_areas_geograficas), read in the same language as the municipality.
    ''' </summary>
    Public Function dbCmdSelectXMLDocumentosEncargantesProvincia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim idbCommand As IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder

        Try

            sqlBuilder = New System.Text.StringBuilder(2088)

            sqlBuilder.Append("SELECT DISTINCT datos_entidades_entidades.id_entidad , iif ( isnull ( ")
            sqlBuilder.Append("PERSONAS.NOMBRE ) , iif ( isnull ( organismos.nombre ) , ' ' , organismos.nombre ")
            sqlBuilder.Append(") , iif ( isnull ( personas.nombre ) , ' ' , personas.nombre ) +' '+IIF ")
            sqlBuilder.Append("( isnull ( personas.apellido1 ) , ' ' , personas.apellido1 ) +' '+IIF ")
            sqlBuilder.Append("( isnull ( personas.apellido2 ) , ' ' , personas.apellido2 ) ) AS nome ")
            sqlBuilder.Append(", iif ( isnull ( [calle] ) , ' ' , [calle] ) +iif ( isnull ( [numero] ")
            sqlBuilder.Append(") , ' ' , ' , '+[NUMERO] ) +iif ( isnull ( [piso] ) , ' ' , ' , '+[PISO] ")
            sqlBuilder.Append(") AS domicilio , datos_entidades_entidades.nif , iif ( isnull ( [tagimunicipio.nombre] ")
            sqlBuilder.Append(") , ' ' , [tagimunicipio.nombre] ) AS municipio , iif ( isnull ( [tagilocalidad.nombre] ")
            sqlBuilder.Append(") , ' ' , [tagilocalidad.nombre] ) AS localidad , documentos_encargantes.id_encargante ")
            sqlBuilder.Append(", datos_domicilios.codigo_postal AS cp , tipos_areas_geograficas_idiomas.nombre ")
            sqlBuilder.Append("AS provincia ")
            ' The locality and province joins also match id_idioma to tagimunicipio.id_idioma, so
            ' they add no rows for other languages; the parentheses group the joins pairwise.
            sqlBuilder.Append("FROM ( ( ( ( ( documentos_encargantes ")
            sqlBuilder.Append("LEFT JOIN ( ( ( datos_entidades_entidades ")
            sqlBuilder.Append("LEFT JOIN datos_objetos_domicilios ON datos_entidades_entidades.id_entidad ")
            sqlBuilder.Append("= datos_objetos_domicilios.id_objeto_con_domicilio ) ")
            sqlBuilder.Append("LEFT JOIN datos_domicilios ON datos_objetos_domicilios.id_domicilio = ")
            sqlBuilder.Append("datos_domicilios.id_domicilio ) ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_organismos AS organismos ON datos_entidades_entidades.id_entidad ")
            sqlBuilder.Append("= organismos.id_entidad ) ON documentos_encargantes.id_encargante ")
            sqlBuilder.Append("= datos_entidades_entidades.id_entidad ) ")
            sqlBuilder.Append("LEFT JOIN tipos_areas_geograficas_idiomas AS tagimunicipio ON datos_domicilios.id_municipio ")
            sqlBuilder.Append("= tagimunicipio.id_area ) ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_personas AS personas ON datos_entidades_entidades.id_entidad ")
            sqlBuilder.Append("= personas.id_entidad ) ")
            sqlBuilder.Append("LEFT JOIN tipos_areas_geograficas_idiomas AS tagilocalidad ON datos_domicilios.id_localidad ")
            sqlBuilder.Append("= tagilocalidad.id_area AND tagilocalidad.id_idioma = tagimunicipio.id_idioma ) ")
            sqlBuilder.Append("LEFT JOIN tipos_areas_geograficas ON tagimunicipio.id_area = tipos_areas_geograficas.id_area ")
            sqlBuilder.Append(") ")
            sqlBuilder.Append("LEFT JOIN tipos_areas_geograficas_idiomas ON tipos_areas_geograficas.id_padre_area ")
            sqlBuilder.Append("= tipos_areas_geograficas_idiomas.id_area AND tipos_areas_geograficas_idiomas.id_idioma = tagimunicipio.id_idioma ")
            ' tagimunicipio.id_idioma = 2 drops encargantes whose address has no municipality name
            ' in language 2, including those with no address at all.
            sqlBuilder.Append("WHERE ( ( ( tagimunicipio.id_idioma ) = 2 ) AND ( ( documentos_encargantes.id_expediente ")
            sqlBuilder.Append(") = ")
            sqlBuilder.Append(iIdExpediente)
            sqlBuilder.Append(" ) AND ( ( documentos_encargantes.id_documento ) ")
            sqlBuilder.Append("= ")
            sqlBuilder.Append(iIdDocumento)
            sqlBuilder.Append(" ) ) ; ")

            idbCommand = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            Return idbCommand

        Catch ex As Exception
            If Not idbCommand Is Nothing Then
                idbCommand.Dispose()
                idbCommand = Nothing


            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing


        End Try
    End Function

    ''' <summary>
    ''' Produces rows shaped like those of dbCmdSelectXMLEncargantesDeDocumento (id, nome, domicilio
    ''' ending in '. ( municipality ) ', NIF, cp). They are for the representatives of one
    ''' encargante, selected by expediente, document and encargante together.
    ''' </summary>
    Public Function dbCmdSelectXMLRepresentanteDeEncargante(ByVal iIdExpediente As Integer, _
                                                            ByVal iIdDocumento As Integer, _
                                                            ByVal iIdEncargante As Integer) As IDbCommand
        Dim idbCommand As IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder

        Try
            sqlBuilder = New System.Text.StringBuilder(1624)
            sqlBuilder.Append("SELECT DISTINCT datos_entidades_entidades.id_entidad , iif ( isnull ( ")
            sqlBuilder.Append("PERSONAS.NOMBRE ) , iif ( isnull ( organismos.nombre ) , ' ' , organismos.nombre ")
            sqlBuilder.Append(") , iif ( isnull ( personas.nombre ) , ' ' , personas.nombre ) +' '+IIF ")
            sqlBuilder.Append("( isnull ( personas.apellido1 ) , ' ' , personas.apellido1 ) +' '+IIF ")
            sqlBuilder.Append("( isnull ( personas.apellido2 ) , ' ' , personas.apellido2 ) ) AS nome ")
            sqlBuilder.Append(", iif ( isnull ( [calle] ) , ' ' , [calle] ) +iif ( isnull ( [numero] ")
            sqlBuilder.Append(") , ' ' , ' , '+[NUMERO] ) +iif ( isnull ( [piso] ) , ' ' , ' , '+[PISO] ")
            sqlBuilder.Append(") +iif ( isnull ( tagi.nombre ) , ' ' , '. ( '+tagi.nombre+' ) ' ) ")
            sqlBuilder.Append("AS domicilio , datos_entidades_entidades.nif, datos_domicilios.Codigo_Postal as cp ")
            sqlBuilder.Append("FROM ( encargantes_representantes ")
            sqlBuilder.Append("LEFT JOIN ( ( ( ( datos_entidades_entidades ")
            sqlBuilder.Append("LEFT JOIN datos_objetos_domicilios ON datos_entidades_entidades.id_entidad ")
            sqlBuilder.Append("= datos_objetos_domicilios.id_objeto_con_domicilio ) ")
            sqlBuilder.Append("LEFT JOIN datos_domicilios ON datos_objetos_domicilios.id_domicilio = ")
            sqlBuilder.Append("datos_domicilios.id_domicilio ) ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_organismos AS organismos ON datos_entidades_entidades.id_entidad ")
            sqlBuilder.Append("= organismos.id_entidad ) ")
            sqlBuilder.Append("LEFT JOIN tipos_areas_geograficas_idiomas AS tagi ON datos_domicilios.id_municipio ")
            sqlBuilder.Append("= tagi.id_area ) ON encargantes_representantes.id_representante = ")
            sqlBuilder.Append("datos_entidades_entidades.id_entidad ) ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_personas AS personas ON datos_entidades_entidades.id_entidad ")
            sqlBuilder.Append("= personas.id_entidad ")
            ' As in dbCmdSelectXMLDocumentosRepresentantes, the language test on tagi excludes
            ' representatives without a municipality name row in language 2.
            sqlBuilder.Append("WHERE ( ( ( tagi.id_idioma ) = 2 ) AND ( ( encargantes_representantes.id_expediente ")
            sqlBuilder.Append(") = ")
            sqlBuilder.Append(iIdExpediente)
            sqlBuilder.Append(" ) AND ( ( encargantes_representantes.id_documento ")
            sqlBuilder.Append(") = ")
            sqlBuilder.Append(iIdDocumento)
            sqlBuilder.Append(" ) AND ( ( encargantes_representantes.id_encargante ")
            sqlBuilder.Append(") = ")
            sqlBuilder.Append(iIdEncargante)
            sqlBuilder.Append(" ) ) ; ")

            idbCommand = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            Return idbCommand


        Catch ex As Exception
            If Not idbCommand Is Nothing Then
                idbCommand.Dispose()
                idbCommand = Nothing


            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing

        End Try
    End Function
    ''' <summary>
    ''' Lists every colegiado of the document with every function held in it, with no function
    ''' filter, using the same SELECT and joins as the directores and autores queries. iIdEntidad =
    ''' -1 means all colegiados. Any other value keeps only the colegiado whose
    ''' arq_colegiados.id_entidad matches.
    ''' </summary>
    Public Function dbCmdSelectXMLColegiadosDeDocumento(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdDocumento As Integer, _
                                                         ByVal iIdIdioma As Integer, _
                                                        ByVal iIdEntidad As Integer) As IDbCommand
        Dim IDBcommand As IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder


        Try

            ' Crea la sentencia SQL

            sqlBuilder = New System.Text.StringBuilder(986)
            sqlBuilder.Append("SELECT arq_colegiados.id_colegiado_actual, Iif(IsNull(datos_entidades_personas.apellido1 + ")
            sqlBuilder.Append("' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre)")
            sqlBuilder.Append(",datos_entidades_organismos.nombre,")
            sqlBuilder.Append("datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre) as nombre")
            sqlBuilder.Append(", documentos_colegiados.porcentaje, documentos_colegiados_funciones.id_funcion")
            sqlBuilder.Append(", tipos_documentos_funciones_colegiados.Codigo as funcion, documentos_colegiados.id_gestion_cobro , arq_colegiados.Id_Entidad as id_entidad")
            sqlBuilder.Append(" FROM (((((documentos ")
            sqlBuilder.Append("INNER JOIN documentos_colegiados ON ((documentos.id_expediente ")
            sqlBuilder.Append("= documentos_colegiados.id_expediente) AND (documentos.id_documento ")
            sqlBuilder.Append("= documentos_colegiados.id_documento))) ")
            sqlBuilder.Append("INNER JOIN arq_colegiados ON documentos_colegiados.id_colegiado ")
            sqlBuilder.Append("= arq_colegiados.id_colegiado) ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_personas ON arq_colegiados.id_entidad ")
            sqlBuilder.Append("= datos_entidades_personas.id_entidad) ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_organismos ON arq_colegiados.id_entidad ")
            sqlBuilder.Append("= datos_entidades_organismos.id_entidad) ")
            sqlBuilder.Append("INNER JOIN documentos_colegiados_funciones ON (documentos_colegiados_funciones.id_colegiado ")
            sqlBuilder.Append("= arq_colegiados.id_colegiado )) ")
            sqlBuilder.Append("INNER JOIN TIPOS_documentos_funciones_colegiados ON documentos_colegiados_funciones.id_funcion ")
            sqlBuilder.Append("= TIPOS_documentos_funciones_colegiados.id_funcion ")
            sqlBuilder.Append("WHERE documentos.id_documento = ")
            sqlBuilder.Append(iIdDocumento)
            sqlBuilder.Append(" AND documentos.id_expediente = ")
            sqlBuilder.Append(iIdExpediente)
            sqlBuilder.Append(" AND (documentos.id_documento = documentos_colegiados_funciones.id_documento)")
            sqlBuilder.Append(" AND (documentos.id_expediente = documentos_colegiados_funciones.id_expediente)")

            'si viene informado el colegiado 
            If Not iIdEntidad = -1 Then
                ' For iIdEntidad 42 this appends ' AND arq_colegiados.id_entidad = 42'; CStr gives
                ' the same digits that appending the integer would.
                sqlBuilder.Append(" AND arq_colegiados.id_entidad = " & CStr(iIdEntidad) & "")
            End If

            ' Crea el objeto IDbCommand
            IDBcommand = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            ' Retorna el comando creado
            Return IDBcommand

        Catch ex As Exception
            If Not IDBcommand Is Nothing Then
                IDBcommand.Dispose()
                IDBcommand = Nothing
            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Calls the four-argument form with -1 so no entity filter is added. An exception there has
    ''' already been logged and turned into LogSavedException; this Catch logs that
    ''' LogSavedException as well and throws a new one.
    ''' </summary>
    Public Function dbCmdSelectXMLColegiadosDeDocumento(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdDocumento As Integer, _
                                                         ByVal iIdIdioma As Integer) As IDbCommand
        Try
            Return dbCmdSelectXMLColegiadosDeDocumento(iIdExpediente, iIdDocumento, iIdIdioma, -1)
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns name, address line with municipality, NIF, postal code and municipality language for
    ''' the entity of a colegiado. The entity is reached from arq_colegiados, so an entity with no
    ''' arq_colegiados row returns nothing.
    ''' </summary>
    Public Function dbCmdSelectXMLDomiclioColegiado(iIdEntidad As Integer) As IDbCommand
        Dim idbCommand As IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder

        Try

            sqlBuilder = New System.Text.StringBuilder(1413)
            sqlBuilder.Append("SELECT DISTINCT datos_entidades_entidades.id_entidad , iif ( isnull ( ")
            sqlBuilder.Append("[PERSONAS].[NOMBRE] ) , iif ( isnull ( [organismos].[nombre] ) , ' ")
            sqlBuilder.Append("' , [organismos].[nombre] ) , iif ( isnull ( [personas].[nombre] ) , ")
            sqlBuilder.Append("' ' , [personas].[nombre] ) +' '+IIF ( isnull ( [personas].[apellido1] ")
            sqlBuilder.Append(") , ' ' , [personas].[apellido1] ) +' '+IIF ( isnull ( [personas].[apellido2] ")
            sqlBuilder.Append(") , ' ' , [personas].[apellido2] ) ) AS nome , iif ( isnull ( [calle] ")
            sqlBuilder.Append(") , ' ' , [calle] ) +iif ( isnull ( [numero] ) , ' ' , ' , '+[NUMERO] ")
            sqlBuilder.Append(") +iif ( isnull ( [piso] ) , ' ' , ' , '+[PISO] ) +iif ( isnull ( tagi.nombre ")
            sqlBuilder.Append(") , ' ' , '. ( '+tagi.nombre+' ) ' ) AS domicilio , datos_entidades_entidades.nif ")
            sqlBuilder.Append(", tagi.id_idioma, datos_domicilios.Codigo_Postal as cp  ")
            sqlBuilder.Append("FROM arq_colegiados ")
            sqlBuilder.Append("LEFT JOIN ( ( ( ( ( datos_entidades_entidades ")
            sqlBuilder.Append("LEFT JOIN datos_objetos_domicilios ON datos_entidades_entidades.id_entidad ")
            sqlBuilder.Append("= datos_objetos_domicilios.id_objeto_con_domicilio ) ")
            sqlBuilder.Append("LEFT JOIN datos_domicilios ON datos_objetos_domicilios.id_domicilio = ")
            sqlBuilder.Append("datos_domicilios.id_domicilio ) ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_organismos AS organismos ON datos_entidades_entidades.id_entidad ")
            sqlBuilder.Append("= organismos.id_entidad ) ")
            sqlBuilder.Append("LEFT JOIN tipos_areas_geograficas_idiomas AS tagi ON datos_domicilios.id_municipio ")
            sqlBuilder.Append("= tagi.id_area ) ")
            sqlBuilder.Append("LEFT JOIN datos_entidades_personas AS personas ON datos_entidades_entidades.id_entidad ")
            sqlBuilder.Append("= personas.id_entidad ) ON arq_colegiados.id_entidad = datos_entidades_entidades.id_entidad ")
            sqlBuilder.Append("WHERE ( ( ( datos_entidades_entidades.id_entidad ) = ")
            sqlBuilder.Append(iIdEntidad)
            sqlBuilder.Append(" ) ")
            ' The municipality name must exist in language 2, so only addresses with such a row
            ' are returned; an entity with several addresses yields one row per address.
            sqlBuilder.Append("AND ( ( tagi.id_idioma ) = 2 ) ) ; ")

            idbCommand = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            Return idbCommand

        Catch ex As Exception
            If Not idbCommand Is Nothing Then
                idbCommand.Dispose()
                idbCommand = Nothing

            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Returns the expediente's main fields with its tarifa, tipología, and the names of its
    ''' trabajo and clase de encargo in language 2. expedientes_tipologias is joined on
    ''' et.id_expediente, so several tarifas or tipologías give one row per combination.
    ''' </summary>
    Public Function dbCmdSelectXMLExpedienteTipoTrabajoClaseEncargo(ByVal iIdExpediente As Integer) As IDbCommand
        Dim iDBcommand As IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder

        Try

            sqlBuilder = New System.Text.StringBuilder(980)
            sqlBuilder.Append("SELECT e.id_expediente , e.expediente_codigo , e.id_clase_encargo , ")
            sqlBuilder.Append("e.id_trabajo , e.id_estatus , e.fecha_entrada , e.fecha_cierre , ")
            sqlBuilder.Append("E.TITULO , e.observaciones , e.id_tipo_encargante , et.id_tarifa , ")
            sqlBuilder.Append("etp.id_tipologia , tipos_expedientes_trabajos_idiomas.nombre AS trabajo ")
            sqlBuilder.Append(", tipos_expedientes_clases_encargo_idiomas.nombre AS claseencargo ")
            sqlBuilder.Append("FROM ( ( ( expedientes AS e ")
            sqlBuilder.Append("LEFT JOIN tipos_expedientes_trabajos_idiomas ON e.id_trabajo = tipos_expedientes_trabajos_idiomas.id_trabajo ")
            sqlBuilder.Append(") ")
            sqlBuilder.Append("LEFT JOIN tipos_expedientes_clases_encargo_idiomas ON e.id_clase_encargo ")
            sqlBuilder.Append("= tipos_expedientes_clases_encargo_idiomas.id_clase_encargo ) ")
            sqlBuilder.Append("LEFT JOIN expedientes_tarifas AS et ON e.id_expediente = et.id_expediente ")
            sqlBuilder.Append(") ")
            sqlBuilder.Append("LEFT JOIN expedientes_tipologias AS etp ON et.id_expediente = etp.id_expediente ")
            sqlBuilder.Append("WHERE ( ( ( e.id_expediente ) = ")
            sqlBuilder.Append(iIdExpediente)
            ' These language tests make both name joins required: an expediente with no trabajo or
            ' clase de encargo name in language 2 returns no row.
            sqlBuilder.Append(" ) AND ( ( tipos_expedientes_clases_encargo_idiomas.id_idioma ")
            sqlBuilder.Append(") = 2 ) AND ( ( tipos_expedientes_trabajos_idiomas.id_idioma ) = ")
            sqlBuilder.Append("2 ) ) ; ")


            iDBcommand = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            Return iDBcommand


        Catch ex As Exception
            If Not iDBcommand Is Nothing Then
                iDBcommand.Dispose()
                iDBcommand = Nothing
            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing


        End Try

    End Function

    ''' <summary>
    ''' Lists the open address links of the expediente, each with its address-type name, street
    ''' line, postal code, and municipality, locality and province names, all in language 2.
    ''' </summary>
    Public Function dbCmdSelectXMLSituacionDeExpediente(ByVal iIdExpediente As Integer) As IDbCommand
        Dim idbCommand As IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder

        Try


            sqlBuilder = New System.Text.StringBuilder(1229)
            ' The street line is calle, ' , ', numero, ' ', piso with '' for Null parts, so calle
            ' 'Real', numero '5', piso Null give 'Real , 5 '.
            sqlBuilder.Append("SELECT DISTINCT tdi.nombre AS td , iif ( isnull ( [ded].[calle] ) , ")
            sqlBuilder.Append("'' , [ded].[calle] ) +' , '+IIF ( isnull ( [ded].[numero] ) , '' , [ded].[numero] ")
            sqlBuilder.Append(") +' '+IIF ( isnull ( [ded].[piso] ) , '' , [ded].[piso] ) AS calle , ")
            sqlBuilder.Append("ded.codigo_postal AS cp , tagi_mun.nombre AS municipio , tagi_loc.nombre ")
            sqlBuilder.Append("AS localidad , tipos_areas_geograficas_idiomas.nombre AS provincia ")
            sqlBuilder.Append("FROM ( ( datos_domicilios AS ded ")
            ' The province name is the tipos_areas_geograficas_idiomas row of the municipality's
            ' parent area.
            sqlBuilder.Append("LEFT JOIN ( ( tipos_areas_geograficas_idiomas AS tagi_mun ")
            sqlBuilder.Append("LEFT JOIN tipos_areas_geograficas ON tagi_mun.id_area = tipos_areas_geograficas.id_area ")
            sqlBuilder.Append(") ")
            sqlBuilder.Append("LEFT JOIN tipos_areas_geograficas_idiomas ON tipos_areas_geograficas.id_padre_area ")
            sqlBuilder.Append("= tipos_areas_geograficas_idiomas.id_area ) ON ded.id_municipio = ")
            sqlBuilder.Append("tagi_mun.id_area ) ")
            sqlBuilder.Append("LEFT JOIN tipos_areas_geograficas_idiomas AS tagi_loc ON ded.id_localidad ")
            sqlBuilder.Append("= tagi_loc.id_area ) ")
            sqlBuilder.Append("LEFT JOIN ( datos_objetos_domicilios AS deed ")
            sqlBuilder.Append("LEFT JOIN tipos_domicilios_idiomas AS tdi ON deed.id_tipo_domicilio = ")
            sqlBuilder.Append("tdi.id_tipo_domicilio ) ON ded.id_domicilio = deed.id_domicilio ")
            ' All language tests and the fecha_final test sit in the WHERE. An address missing any
            ' of the four names in language 2, or whose link has a fecha_final, is dropped;
            ' DISTINCT removes fully identical rows.
            sqlBuilder.Append("WHERE ( ( ( tipos_areas_geograficas_idiomas.id_idioma ) = 2 ) AND ")
            sqlBuilder.Append("( ( deed.fecha_final ) IS NULL ) AND ( ( deed.id_objeto_con_domicilio ")
            sqlBuilder.Append(") = ")
            sqlBuilder.Append(iIdExpediente)
            sqlBuilder.Append(" ) AND ( ( tagi_mun.id_idioma ) = 2 ) AND ( ")
            sqlBuilder.Append("( tagi_loc.id_idioma ) = 2 ) AND ( ( tdi.id_idioma ) = 2 ) ) ; ")

            idbCommand = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            Return idbCommand

        Catch ex As Exception
            If Not idbCommand Is Nothing Then
                idbCommand.Dispose()
                idbCommand = Nothing
            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing
        End Try

    End Function

    Public Function dbCmdSelectXMLColegiadosGestionCobro(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim iDBCommand As IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder

        Try
            ' Returns id_gestion_cobro once per colegiado row of the document, so three colegiados
            ' give three values, even when equal; a document with no colegiados gives no rows.
            sqlBuilder = New System.Text.StringBuilder(450)

            sqlBuilder.Append("SELECT documentos_colegiados.id_gestion_cobro ")
            sqlBuilder.Append("FROM documentos ")
            ' The join uses both id_documento and id_expediente, so colegiados of a document with
            ' the same number in another expediente are not mixed in.
            sqlBuilder.Append("INNER JOIN documentos_colegiados ON ( documentos.id_documento = documentos_colegiados.id_documento ")
            sqlBuilder.Append(") AND ( documentos.id_expediente = documentos_colegiados.id_expediente ")
            sqlBuilder.Append(") ")
            sqlBuilder.Append("WHERE ( ( ( documentos.id_expediente ) = ")
            sqlBuilder.Append(iIdExpediente)
            sqlBuilder.Append(" ) AND ( ")
            sqlBuilder.Append("( documentos.id_documento ) = ")
            sqlBuilder.Append(iIdDocumento)
            sqlBuilder.Append(" ) ) ; ")

            iDBCommand = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            Return iDBCommand
        Catch ex As Exception
            If Not iDBCommand Is Nothing Then
                iDBCommand.Dispose()
                iDBCommand = Nothing


            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing

        End Try


    End Function

    ''' <summary>
    ''' Genera la sentencia SQL necesaria para recuperar los domicilios y sus datos de una entidad determinada
    ''' </summary>
    Public Function dbCmdSelectXMLDomiciliosEntidad(ByVal iIdEntidad As Integer, ByVal iIdIdioma As Integer, ByVal iTipoDomicilio As Integer, ByVal bMandarFactura As Boolean) As IDbCommand

        ' The language comes in as iIdIdioma, and every value passes through
        ' QueryLiteral.FromNumber. All tables are comma-listed and tied in the WHERE, so only open
        ' links are returned. Each must have municipality, locality and address-type names in that
        ' language.
        Dim IDBcommand As IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder


        Try

            ' Crea la sentencia SQL
            sqlBuilder = New System.Text.StringBuilder(728)
            ' Calle joins calle, ', ', numero, ' ', piso with '' for Null parts, and Situacion
            ' adds ', ' and the municipality. Calle 'Real', numero '5', piso Null and municipality
            ' 'Vila' give Calle 'Real, 5 ' and Situacion 'Real, 5 , Vila'.
            sqlBuilder.Append("SELECT tdi.nombre AS TD , iif(isnull(ded.calle),'',ded.calle) + ', ' + iif(isnull(ded.numero),'',ded.numero) + ' ' + iif(isnull(ded.piso),'',ded.piso) AS Calle ")
            sqlBuilder.Append(", ded.codigo_postal AS Cp, tagi_mun.nombre AS Municipio,")
            sqlBuilder.Append(" iif(isnull(ded.calle),'',ded.calle) + ', ' + iif(isnull(ded.numero),'',ded.numero) + ' ' + iif(isnull(ded.piso),'',ded.piso) + ', '+tagi_mun.nombre AS Situacion ")
            sqlBuilder.Append("FROM DATOS_DOMICILIOS AS ded , DATOS_OBJETOS_DOMICILIOS ")
            sqlBuilder.Append("AS deed , tipos_areas_geograficas_idiomas AS tagi_mun , tipos_areas_geograficas_idiomas ")
            sqlBuilder.Append("AS tagi_loc , tipos_domicilios_idiomas AS tdi ")
            sqlBuilder.Append("WHERE deed.id_domicilio = ded.id_domicilio AND deed.fecha_final IS ")
            ' id_objeto_con_domicilio is compared here with an entity id, the same column other
            ' queries in this module compare with an expediente id.
            sqlBuilder.Append("NULL AND deed.id_objeto_con_domicilio = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            sqlBuilder.Append("AND tagi_mun.id_area = ded.id_municipio AND tagi_loc.id_area = ded.id_localidad ")
            sqlBuilder.Append("AND tagi_mun.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " AND ")
            sqlBuilder.Append("TAGI_LOC.ID_IDIOMA = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " AND deed.id_tipo_domicilio ")
            sqlBuilder.Append("= tdi.id_tipo_domicilio AND tdi.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")

            ' -1 means any address type; any other value keeps only links of that type.
            If Not iTipoDomicilio = -1 Then
                sqlBuilder.Append(" AND tdi.Id_Tipo_Domicilio = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iTipoDomicilio))
            End If

            ' False adds no condition, so addresses with and without mandarfactura set are
            ' returned alike; only True narrows to mandarfactura = 1.
            If bMandarFactura Then
                sqlBuilder.Append(" AND deed.mandarfactura =1 ")

            End If

            ' Crea el objeto IDbCommand
            IDBcommand = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            ' Retorna el comando creado
            Return IDBcommand

        Catch ex As Exception
            If Not IDBcommand Is Nothing Then
                IDBcommand.Dispose()
                IDBcommand = Nothing
            End If


            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing


        End Try
    End Function

    ''' <summary>
    ''' Returns the document's ids, the expediente code and title, the document title, a combined
    ''' document code and the document's delegation and format ids. It gets them by joining
    ''' documentos to expedientes on id_expediente.
    ''' </summary>
    Public Function dbCmdSelectXMLDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim IDBcommand As IDbCommand
        Dim sqlBuilder As System.Text.StringBuilder

        Try

            ' Crea la sentencia SQL
            sqlBuilder = New System.Text.StringBuilder(384)
            sqlBuilder.Append("SELECT d.id_expediente , d.id_documento ,  expediente_codigo , e.titulo as Expediente_Titulo, ")
            ' Documento_Codigo is the expediente code, ', ' and Chr of id_documento, the character
            ' with that code. Expediente code 'X' with id_documento 65 gives 'X, A'.
            sqlBuilder.Append(" d.titulo  as Documento_Titulo, Expediente_Codigo+', '+chr(id_documento) as Documento_Codigo, ")
            sqlBuilder.Append(" d.Id_Delegacion_Economica,d.Id_Delegacion_Tramite,d.id_tratamiento_Formato ")
            sqlBuilder.Append(" FROM documentos d, expedientes e  ")
            sqlBuilder.Append("WHERE e.id_expediente=d.id_expediente ")
            sqlBuilder.Append(" AND d.id_expediente = ")
            sqlBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sqlBuilder.Append(" AND d.id_documento = ")
            sqlBuilder.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            ' Crea el objeto IDbCommand
            IDBcommand = Database.Item("DBCentral").NewCommand(sqlBuilder.ToString)

            ' Retorna el comando creado
            Return IDBcommand

        Catch ex As Exception
            If Not IDBcommand Is Nothing Then
                IDBcommand.Dispose()
                IDBcommand = Nothing
            End If

            Server.LogServer.SaveErrorInLogFile(ex)
            ' Registra informacion en el LOG sobre la excepcion capturada
            Throw New Log.LogSavedException
        Finally
            sqlBuilder = Nothing
        End Try
    End Function

End Module
