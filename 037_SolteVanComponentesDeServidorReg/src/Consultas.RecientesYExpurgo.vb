' Builds SQL text for the "DBCentral" connection and returns it as an unexecuted IDbCommand, so
' the caller runs the command and owns its disposal. The queries cover expedient attributes,
' recently modified expedientes and documents, the explorer listing, folder and label id lookups,
' the yearly incident counter, visado and signature updates, state-based document lists, expurgo
' views and technical data. Most values become SQL literals through the connection's QueryLiteral
' helpers, while a few integers are concatenated as text. Every builder shares the same failure
' path: the exception is written to the server log and replaced by Log.LogSavedException. The only
' state they share is the "DBCentral" entry looked up on each call.
Imports Generic
Imports Generic.Databases


Partial Public Module Consultas
    ''' <summary>
    ''' Builds an INSERT of one attribute value for an expediente, with optional audit columns
    ''' supplied by the caller as two ready-made SQL fragments.
    ''' </summary>
    Public Function dbCmdInsertAtributoExpediente(ByVal iIdExpediente As Integer, ByVal iIdAtributo As Integer, ByVal sValor As String,
                                    ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String) As IDbCommand
        Dim sSQL As Text.StringBuilder
        Try
            sSQL = New Text.StringBuilder(635)
            sSQL.Append("INSERT INTO expedientes_atributos ")
            ' sAuditInsertInto is joined straight after "valor ", so it must be empty or begin
            ' with a comma, for example ", col_a, col_b".
            sSQL.Append("(id_expediente,id_atributo,valor " & sAuditInsertInto & ")")
            sSQL.Append(" VALUES ( ")
            sSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSQL.Append(" , ")
            sSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAtributo))
            sSQL.Append(" , ")
            sSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sValor))
            ' sAuditInsertValues must supply as many comma-led values as sAuditInsertInto names
            ' columns, in the same order, or the INSERT will not match its column list.
            sSQL.Append(sAuditInsertValues & " ) ")

            Return Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not (dbCmdInsertAtributoExpediente Is Nothing) Then
                dbCmdInsertAtributoExpediente.Dispose()
                dbCmdInsertAtributoExpediente = Nothing
            End If
            ' Callers get only Log.LogSavedException, never the original exception, so the details
            ' are found in the server log; every builder below follows this pattern.
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Selects the ids of the attribute types in force at the moment the command is built, meaning
    ''' already started and either open-ended or not yet ended.
    ''' </summary>
    Friend Function dbCmdSelectIdsAtributosDeExpedientes() As IDbCommand
        Dim sSQL As Text.StringBuilder
        Try
            sSQL = New Text.StringBuilder(153)

            sSQL.Append("SELECT Id_Atributo ")
            sSQL.Append("FROM TIPOS_Expedientes_Atributos ")
            ' A row with Fecha_Inicial in the past and Fecha_Final null matches the first branch,
            ' a row whose Fecha_Final is still in the future matches the second, and a row whose
            ' Fecha_Final has already passed matches neither.
            sSQL.Append("WHERE (Fecha_Inicial <= " & Database.Item("DBCentral").QueryLiteral.FromDate(Now) & " ")
            sSQL.Append(" AND Fecha_Final Is NULL ) OR ")
            sSQL.Append("(Fecha_Inicial <= " & Database.Item("DBCentral").QueryLiteral.FromDate(Now) & " ")
            sSQL.Append(" AND Fecha_Final > " & Database.Item("DBCentral").QueryLiteral.FromDate(Now) & ") ")
            Return Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not (dbCmdSelectIdsAtributosDeExpedientes Is Nothing) Then
                dbCmdSelectIdsAtributosDeExpedientes.Dispose()
                dbCmdSelectIdsAtributosDeExpedientes = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the iTop expedientes whose documentary structure was modified most recently, each
    ''' with its latest modification date and its title and codes.
    ''' </summary>
    Friend Function dbCmdSelectExpedientesRecientes(ByVal iTop As Integer) As IDbCommand
        Dim sSQL As Text.StringBuilder
        Try
            sSQL = New Text.StringBuilder(153)

            ' iTop is written into the text as a number, so iTop = 5 produces "SELECT TOP 5"; ties
            ' on the last date can let TOP return more rows in some engines.
            sSQL.Append("SELECT TOP " & iTop & " estructura_documental.Id_Expediente, Max(estructura_documental.Ultima_Modificacion_Fecha) AS Fecha_Modificacion, Expedientes.Titulo, Expedientes.Expediente_Codigo,Expedientes.Expediente_Codigo_Estudio ")
            sSQL.Append("FROM estructura_documental INNER JOIN Expedientes ON estructura_documental.Id_Expediente = Expedientes.Id_Expediente ")
            ' The title and code columns are grouped as well as the id because they sit outside
            ' the MAX aggregate, which leaves one row per expediente.
            sSQL.Append("GROUP BY estructura_documental.Id_Expediente, Expedientes.Titulo, Expedientes.Expediente_Codigo,Expedientes.Expediente_Codigo_Estudio ")
            sSQL.Append("ORDER BY Max(estructura_documental.Ultima_Modificacion_Fecha) DESC ")

            Return Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not (dbCmdSelectExpedientesRecientes Is Nothing) Then
                dbCmdSelectExpedientesRecientes.Dispose()
                dbCmdSelectExpedientesRecientes = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the explorer list of expedientes that entered on or after a date, optionally filtered
    ''' by either code and sorted by last modification or by entry date.
    ''' </summary>
    Friend Function dbCmdSelectExpedientesParaExplorador(ByVal sdtFechaEntrada As String, ByVal sCodigoTortafen As String, ByVal sCodigoEstudio As String, ByVal bOrdenUltimaModificacionEst As Boolean) As IDbCommand
        Dim sSQL As Text.StringBuilder
        Try
            sSQL = New Text.StringBuilder(153)

            sSQL.Append(" Select  Expedientes.Id_Expediente, Expedientes.Fecha_Entrada, Expedientes.Titulo, Expedientes.Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio, Expedientes.Expediente_Codigo_archivo,  ")
            ' Correlated subquery: the name of the municipality of a current address (Fecha_Final
            ' null) in language id 2; TOP 1 keeps a single name when several match, and the column
            ' is NULL when none do.
            sSQL.Append("  (SELECT top 1 TIPOS_Areas_Geograficas_Idiomas.Nombre ")
            sSQL.Append(" FROM(DATOS_Domicilios INNER JOIN DATOS_Objetos_Domicilios On DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio) INNER JOIN TIPOS_Areas_Geograficas_Idiomas On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area ")
            sSQL.Append(" WHERE((Fecha_Final Is null And (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma) = 2) And expedientes.id_expediente = DATOS_Objetos_Domicilios.id_objeto_con_domicilio)  )  As Municipio, ")
            ' Shows the organisation name when the encargante is an organisation, otherwise
            ' "apellido1 nombre" from the person tables; only the first encargante found is used.
            sSQL.Append(" ( select top 1 iif(isnull(datos_entidades_organismos.nombre), datos_entidades_personas.apellido1+ ' '+datos_entidades_personas.nombre, datos_entidades_organismos.nombre) ")
            sSQL.Append(" FROM (documentos_encargantes left outer join datos_entidades_organismos On documentos_encargantes.id_encargante=datos_entidades_organismos.id_entidad) left outer join ")
            sSQL.Append(" datos_entidades_personas on documentos_encargantes.id_encargante=datos_entidades_personas.id_entidad")
            sSQL.Append(" WHERE documentos_encargantes.id_expediente = expedientes.id_expediente ) As Nombre")

            ' The inner join with estructura_documental drops expedientes that have no structure
            ' rows, and the GROUP BY below folds the repeated rows it produces back into one per
            ' expediente.
            sSQL.Append(" FROM estructura_documental INNER JOIN Expedientes ON estructura_documental.Id_Expediente = Expedientes.Id_Expediente ")
            ' CDate reads the string using the current culture; text it cannot parse throws, which
            ' ends in the logging catch below.
            sSQL.Append(" WHERE Fecha_Entrada>= " & Database.Item("DBCentral").QueryLiteral.FromDate(CDate(sdtFechaEntrada)))
            ' A blank or whitespace code adds no filter; a Nothing code makes Trim throw and
            ' reaches the catch.
            If sCodigoTortafen.Trim <> "" Then
                sSQL.Append(" And Expediente_Codigo = " & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoTortafen))
            End If
            If sCodigoEstudio.Trim <> "" Then
                sSQL.Append(" And Expediente_Codigo_estudio = " & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoEstudio))
            End If
            sSQL.Append(" GROUP By expedientes.Id_Expediente, Fecha_Entrada, Expedientes.Titulo, Expedientes.Expediente_Codigo,Expedientes.Expediente_Codigo_Estudio,  Expedientes.Expediente_Codigo_archivo ")
            ' Both orderings need the GROUP BY above: the first sorts by the newest structure
            ' change of each expediente, the second by entry date.
            If bOrdenUltimaModificacionEst Then
                sSQL.Append(" ORDER BY Max(estructura_documental.Ultima_Modificacion_Fecha) DESC ")
            Else
                sSQL.Append("ORDER BY  FECHA_ENTRADA DESC ")
            End If

            Return Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not (dbCmdSelectExpedientesParaExplorador Is Nothing) Then
                dbCmdSelectExpedientesParaExplorador.Dispose()
                dbCmdSelectExpedientesParaExplorador = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the iTop most recently modified pairs of expediente and workflow object, matching
    ''' structure rows to documents on both expediente and document ids.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosRecientes(ByVal iTop As Integer) As IDbCommand
        Dim sSQL As Text.StringBuilder
        Try
            sSQL = New Text.StringBuilder(153)

            sSQL.Append("Select TOP " & iTop & " estructura_documental.Id_Expediente, Max(estructura_documental.Ultima_Modificacion_Fecha) As Fecha_Modificacion, documentos.id_objeto_unico_workflow ")
            sSQL.Append("FROM estructura_documental INNER JOIN documentos On estructura_documental.Id_Expediente = documentos.Id_Expediente And estructura_documental.Id_documento = documentos.Id_documento")
            sSQL.Append(" GROUP BY estructura_documental.Id_Expediente, documentos.id_objeto_unico_workflow ")
            sSQL.Append(" ORDER BY Max(estructura_documental.Ultima_Modificacion_Fecha) DESC ")


            Return Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not (dbCmdSelectDocumentosRecientes Is Nothing) Then
                dbCmdSelectDocumentosRecientes.Dispose()
                dbCmdSelectDocumentosRecientes = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Selects the highest folder id inside one expediente; the scalar is NULL when the expediente
    ''' has no carpetas yet.
    ''' </summary>
    Friend Function dbCmdSelectMaxIdCarpeta(ByVal iIdExpediente As Integer) As IDbCommand
        Dim sSQL As Text.StringBuilder
        Try
            sSQL = New Text.StringBuilder(141)

            sSQL.Append("Select max ( id_carpeta ) ")
            sSQL.Append("FROM carpetas ")
            sSQL.Append("WHERE id_expediente = ")
            ' The integer is appended as plain text through StringBuilder.Append rather than
            ' QueryLiteral, so 42 becomes "= 42".
            sSQL.Append(iIdExpediente)
            sSQL.Append(" ")

            Return Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmdSelectMaxIdCarpeta Is Nothing Then dbCmdSelectMaxIdCarpeta.Dispose()
            dbCmdSelectMaxIdCarpeta = Nothing
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts a folder with an id supplied by the caller rather than one generated by the
    ''' database, plus the audit columns when the schema has them.
    ''' </summary>
    Friend Function dbCmdInsertCarpeta(ByVal iIdExpediente As Integer, ByVal iIdCarpeta As Integer, ByVal sDescripcion As String, ByVal oAuditValues() As Object) As IDbCommand
        Dim sSQL As Text.StringBuilder
        Try
            Dim sSqlInsertIntoAuditFields As String = ""
            Dim sSqlInsertValuesAudit As String = ""

            ' When the audit columns are missing both fragments stay empty and the INSERT keeps
            ' its four fixed columns.
            If Audit.IsAuditColumnsPresent Then
                sSqlInsertIntoAuditFields = Audit.GetSqlInsertIntoStringForAuditColumns
                sSqlInsertValuesAudit = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            sSQL = New Text.StringBuilder(289)

            sSQL.Append("INSERT INTO carpetas ( id_expediente , id_carpeta , descripcion , fecha " & sSqlInsertIntoAuditFields & " ) VALUES ")
            sSQL.Append("( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCarpeta) & " ")
            sSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion))
            ' The fecha column takes the time at which the command is built, not the time at which
            ' it runs.
            sSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sSQL.Append(sSqlInsertValuesAudit)
            sSQL.Append(" )")

            Return Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmdInsertCarpeta Is Nothing Then dbCmdInsertCarpeta.Dispose()
            dbCmdInsertCarpeta = Nothing
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
    End Function

#Region "Incidencias"
    'para diferenciar si es oledb o sqlserver

    Public Function dbCmdSelectSiguienteNumOrdAnualIncidencias() As IDbCommand
        ' Chooses the query by provider because the two variants read the yearly counter
        ' differently; any other provider skips both branches and the function returns Nothing.
        If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
            Return dbCmdSelectSiguienteNumOrdAnualIncidenciasSqlServer()
        ElseIf Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.OleDB Then
            Return dbCmdSelectSiguienteNumOrdAnualIncidenciasOleDB()
        End If
    End Function

    ''' <summary>
    ''' Reads the highest num_ord_anual among incidents dated in the current calendar year; with no
    ''' incidents yet this year the result is NULL.
    ''' </summary>
    Public Function dbCmdSelectSiguienteNumOrdAnualIncidenciasSqlServer() As IDbCommand
        Dim sSQL As Text.StringBuilder
        Try
            ' The start is the first day of the current year and the end adds one year, so for
            ' year Y the range runs from the start of Y up to, but not including, the start of
            ' Y+1.
            Dim dFechaInicio As Date = "01/01/" & Now.Year.ToString
            Dim dFechaFin As Date = dFechaInicio.AddYears(1)

            sSQL = New Text.StringBuilder(120)

            sSQL.Append("Select max ( num_ord_anual ) ")
            sSQL.Append("FROM libro_incidencias ")
            sSQL.Append("WHERE fecha> = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaInicio) & " ")
            sSQL.Append("And fecha< " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaFin) & " ")

            Return Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmdSelectSiguienteNumOrdAnualIncidenciasSqlServer Is Nothing Then
                dbCmdSelectSiguienteNumOrdAnualIncidenciasSqlServer.Dispose()
                dbCmdSelectSiguienteNumOrdAnualIncidenciasSqlServer = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
    End Function

    'en access no funciona el max, hay que usar min, porque los máximos los ha puesto en positivos 
    ' cuando le ha sumado 1.000.000

    Public Function dbCmdSelectSiguienteNumOrdAnualIncidenciasOleDB() As IDbCommand
        Dim sSQL As Text.StringBuilder
        Try
            Dim dFechaInicio As Date = "01/01/" & Now.Year.ToString
            Dim dFechaFin As Date = dFechaInicio.AddYears(1)

            sSQL = New Text.StringBuilder(120)

            ' Only negative values count here, so MIN yields the most negative one; if the year
            ' has no negative num_ord_anual the result is NULL.
            sSQL.Append("Select min ( num_ord_anual ) ")
            sSQL.Append("FROM libro_incidencias ")
            ' The "=" or ">" pair covers the same range as ">=" on the start date, and the end
            ' bound stays exclusive as in the SQL Server variant.
            sSQL.Append("WHERE (fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaInicio) & " ")
            sSQL.Append(" Or fecha > " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaInicio) & ") ")
            sSQL.Append("And fecha< " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaFin) & " ")
            sSQL.Append(" And num_ord_anual<0 ") ' para que coja el mínimo que está negativo 

            Return Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmdSelectSiguienteNumOrdAnualIncidenciasOleDB Is Nothing Then
                dbCmdSelectSiguienteNumOrdAnualIncidenciasOleDB.Dispose()
                dbCmdSelectSiguienteNumOrdAnualIncidenciasOleDB = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Sets the visado date of one document and, optionally, the visador and the seal, adding audit
    ''' values when the schema has audit columns.
    ''' </summary>
    Public Function dbCmdUpdateFechaVisado(ByVal iIdExpediente As Integer,
                                           ByVal iIdDocumento As Integer,
                                           ByVal dtFechaVisado As Date,
                                           ByVal iIdEntidadVisador As Integer,
                                           ByVal iIdSello As Integer,
                                           ByVal oAuditValues() As Object) As IDbCommand
        Dim sSQL As Text.StringBuilder
        Try
            sSQL = New Text.StringBuilder(293)
            Dim sUpdateValuesAudit As String = ""
            If Audit.IsAuditColumnsPresent Then
                sUpdateValuesAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            sSQL.Append("UPDATE documentos Set fecha_visado = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaVisado))
            ' -1 means "leave this column unchanged": with iIdEntidadVisador = 7 and iIdSello = -1
            ' the SET list becomes "fecha_visado = <date>, id_visador = 7" and id_sello keeps its
            ' stored value.
            If Not iIdEntidadVisador = -1 Then
                sSQL.Append(", id_visador = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadVisador) & " ")
            End If
            If Not iIdSello = -1 Then
                sSQL.Append(", id_sello = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdSello) & " ")
            End If
            ' The audit fragment is placed between the SET list and WHERE, so it must start with a
            ' comma when it is not empty.
            sSQL.Append(" " & sUpdateValuesAudit)
            sSQL.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " And ")
            sSQL.Append("id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")

            Return Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateFechaVisado Is Nothing Then
                dbCmdUpdateFechaVisado.Dispose()
                dbCmdUpdateFechaVisado = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Overload without a seal: it passes -1, so this path never changes id_sello.
    ''' </summary>
    Public Function dbCmdUpdateFechaVisado(ByVal iIdExpediente As Integer,
                                           ByVal iIdDocumento As Integer,
                                           ByVal dtFechaVisado As Date,
                                           ByVal iIdEntidadVisador As Integer,
                                           ByVal oAuditValues() As Object) As IDbCommand
        Try
            Return dbCmdUpdateFechaVisado(iIdExpediente, iIdDocumento, dtFechaVisado, iIdEntidadVisador, -1, oAuditValues)
        Catch ex As Exception
            ' An exception from the six-argument version, already logged there, is caught here
            ' too, logged again and replaced by a new LogSavedException.
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Links one document to a signed element by updating id_elemento_firmado, with audit values
    ''' added when the schema has them.
    ''' </summary>
    Public Function dbCmdUpdateIdElementoFirmadoDocumento(ByVal iIdExpediente As Integer,
                                                          ByVal iIdDocumento As Integer,
                                                          ByVal iIdElementoFirmado As Integer,
                                                          ByVal oAuditValues() As Object) As IDbCommand
        Dim sSQL As Text.StringBuilder
        Try
            Dim sUpdateValuesAudit As String = ""
            If Audit.IsAuditColumnsPresent Then
                sUpdateValuesAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            sSQL = New Text.StringBuilder(504)
            sSQL.Append("UPDATE documentos Set id_elemento_firmado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")
            ' The audit fragment follows the id value's trailing space and precedes WHERE, so when
            ' present it must open with a comma.
            sSQL.Append(sUpdateValuesAudit)
            sSQL.Append("")
            sSQL.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sSQL.Append("And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")

            Return Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmdUpdateIdElementoFirmadoDocumento Is Nothing Then
                dbCmdUpdateIdElementoFirmadoDocumento.Dispose()
                dbCmdUpdateIdElementoFirmadoDocumento = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Selects the highest label id for one document of one expediente; the scalar is NULL when
    ''' that document has no labels.
    ''' </summary>
    Friend Function dbCmdSelectMaxIdEtiqueta(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sSQL As Text.StringBuilder
        Try
            sSQL = New Text.StringBuilder(141)

            sSQL.Append("Select max ( Id_Etiqueta ) ")
            sSQL.Append("FROM Etiquetas_Documento ")
            sSQL.Append("WHERE Id_Expediente = ")
            sSQL.Append(iIdExpediente)
            sSQL.Append(" And")
            sSQL.Append(" Id_Documento = ")
            sSQL.Append(iIdDocumento)
            Return Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmdSelectMaxIdEtiqueta Is Nothing Then dbCmdSelectMaxIdEtiqueta.Dispose()
            dbCmdSelectMaxIdEtiqueta = Nothing
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists documents with an open state 18 that also have open states 19 and 35 and no open state
    ''' 20, ordered by expediente and document.
    ''' </summary>
    Public Function dbCmdSelectDocumentosTramitadosyCertificadosPendientesdeRetirar() As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As Text.StringBuilder
        Try

            sSQL = New Text.StringBuilder(120)

            sSQL.Append(" SELECT  id_Expediente, id_documento, Id_Estado_Documento  ")
            ' Each document is joined through its workflow object id, so every condition below
            ' applies to the states of that same document.
            sSQL.Append(" FROM         Estados_Documentos inner join  documentos on  Estados_Documentos.id_objeto_unico_workflow=documentos.id_objeto_unico_workflow ")
            'Certificado y tramitado en BBDD Central
            sSQL.Append(" WHERE     (Id_Estado_Documento = 18) AND (Fecha_Final IS NULL) ")
            'Excluye Retirado en  web
            sSQL.Append(" and Estados_Documentos.id_objeto_unico_workflow not in  ")
            sSQL.Append(" (select Estados_Documentos.id_objeto_unico_workflow from estados_documentos where id_estado_documento=20 and fecha_final is null) ")
            'Pendientes de Retirar en  web
            sSQL.Append(" and Estados_Documentos.id_objeto_unico_workflow  in  ")
            sSQL.Append(" (select Estados_Documentos.id_objeto_unico_workflow from estados_documentos where id_estado_documento=19 and fecha_final is null) ")
            'Entregado al colegio en BBDD Central
            sSQL.Append(" and Estados_Documentos.id_objeto_unico_workflow  in  ")
            sSQL.Append(" (select Estados_Documentos.id_objeto_unico_workflow from estados_documentos where id_estado_documento=35 and fecha_final is null) ")

            sSQL.Append(" Order by Id_Expediente,Id_Documento ")

            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

            Return dbCmd

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSQL = Nothing
            ' Return has already captured the command before Finally runs, so clearing the local
            ' here does not take the command away from the caller.
            dbCmd = Nothing
        End Try
    End Function

#Region "Expurgo"
    ''' <summary>
    ''' Reads the expurgo-selectable rows for one expediente, with its related expediente, codes,
    ''' location, encargante and archive data.
    ''' </summary>
    Public Function dbCmdSelectExpedientesExpurgoSeleccionables(ByVal iIdExpediente As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As Text.StringBuilder
        Try
            sSQL = New Text.StringBuilder(120)

            sSQL.Append(" SELECT   [id_colegiado]      ,[id_expediente]      ,[id_expediente_relacionado]      ,[cod_expediente]      ,[cod_expediente_relacionado]      ,[titulo_expediente]      ,[ano_expediente]      ,[fecha_expediente]      ,[Ubicacion_expediente]      ,[Concello_Expediente]      ,[Provincia_Expediente]      ,[Encargante_Expediente]      ,[codigo_expediente_archivo]      ,[codigo_archivo_del]      ,[id_expediente_ordenacion]")
            ' The three-part bracketed name points at the dbo schema of the web database, so the
            ' "DBCentral" connection must be a SQL Server login that can read that database.
            sSQL.Append(" From [web].[dbo].[Expurgo_Expedientes_Seleccionables] ")
            sSQL.Append(" where id_expediente =" & iIdExpediente.ToString)

            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
            Return dbCmd
        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSQL = Nothing
            dbCmd = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the expurgo archive rows recorded for one expediente from the same web database.
    ''' </summary>
    Public Function dbCmdSelectExpedientesExpurgoSeleccionados(ByVal iIdExpediente As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As Text.StringBuilder
        Try
            sSQL = New Text.StringBuilder(120)

            ' SELECT * returns whatever columns Expurgo_Archivos_Expedientes has, so readers of
            ' the result should look up columns by name.
            sSQL.Append(" SELECT   * ")
            sSQL.Append(" From [web].[dbo].[Expurgo_Archivos_Expedientes] ")
            sSQL.Append(" where id_expediente =" & iIdExpediente.ToString)

            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
            Return dbCmd
        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSQL = Nothing
            dbCmd = Nothing
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Para los documentos firmados con token el número de documentos que mandamos son los que están en estado firmado
    '''  despues de la fecha que le pasamos 
    ''' </summary>
    ''' <remarks>Se tiene que cumplir que la fehca de la fehca de firma del documento sea mayor o igual 
    ''' que la fehca</remarks>
    Friend Function dbCmdSelectDocumentosEnvioCompletoFirmadosConToken(ByVal dtFechaFirma As Date, ByVal iidEntidadCertificadora As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sSQL As Text.StringBuilder
        Try
            sSQL = New Text.StringBuilder(120)

            sSQL.Append(" Select     Expedientes.Expediente_Codigo, Estructura_Documental.Id_Documento, documentos.Titulo ")
            ' The join chain runs from expediente to document, its structure entries, their files
            ' and each file's signature instance, and it also requires an
            ' Actualizaciones_documentos row for the document.
            sSQL.Append(" FROM ((Expedientes INNER JOIN Documentos On Expedientes.Id_Expediente = Documentos.Id_Expediente) INNER JOIN (Estructura_Documental INNER JOIN ((Archivos INNER JOIN Instancias_Nuevas_Firmas On Archivos.Id_Elemento_Firmado = Instancias_Nuevas_Firmas.Id_Elemento_Firmado) INNER JOIN Estructura_Documental_Archivos On Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo) On Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura) On (Documentos.Id_Documento = Estructura_Documental.Id_Documento) And (Documentos.Id_Expediente = Estructura_Documental.Id_Expediente)) INNER JOIN Actualizaciones_documentos On (Documentos.id_documento = Actualizaciones_documentos.id_documento) And (Documentos.Id_Expediente = Actualizaciones_documentos.Id_Expediente) ")
            sSQL.Append(" WHERE     (Instancias_Nuevas_Firmas.Fecha_Firma >= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFirma) & ")")
            sSQL.Append(" And documentos.enviocompleto = 1  ")
            ' A document passes when it changed after its last update, was never updated (date
            ' NULL) or belongs to an expediente with a negative id.
            sSQL.Append(" And (documentos.Ultima_modificacion_fecha > Actualizaciones_Documentos.fecha_ultima_actualizacion Or Actualizaciones_Documentos.fecha_ultima_actualizacion Is null Or documentos.id_expediente<0 )")
            ' Rows are not made DISTINCT, so a document with several signed files, or several
            ' signatures, appears once per match.
            sSQL.Append(" And Instancias_Nuevas_Firmas.id_entidad_certificadora = " & iidEntidadCertificadora.ToString)

            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)

            Return dbCmd

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSQL = Nothing
            dbCmd = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Obtiene el presupuesto de ejecución material
    ''' </summary>
    ''' <param name="IdExpediente">id del expediente</param>
    Public Function dbCmdSelectExpedienteDatosTecnicos(ByVal IdExpediente As String) As IDbCommand
        Dim sSQL As Text.StringBuilder
        Try
            ' pasamos subselect a vista
            sSQL = New Text.StringBuilder(183)
            ' Reads the precomputed technical figures of one expediente, pmb, pem, number of
            ' dwellings and surface, from calc_expedientes_datos.
            sSQL.Append("Select id_expediente , pmb , pem , numero_viviendas, superficie ")
            sSQL.Append("FROM calc_expedientes_datos ")
            sSQL.Append("WHERE id_expediente = ")
            ' Val reads the leading number of the string, so "125" gives 125, "125abc" gives 125,
            ' and an empty or non-numeric value gives 0, which matches only an expediente with id
            ' 0.
            sSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(Val(IdExpediente)))
            Return Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not (dbCmdSelectExpedienteDatosTecnicos Is Nothing) Then
                dbCmdSelectExpedienteDatosTecnicos.Dispose()
                dbCmdSelectExpedienteDatosTecnicos = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
    End Function

End Module
