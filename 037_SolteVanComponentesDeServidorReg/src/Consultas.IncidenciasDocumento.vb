' Builds, without executing, the SQL commands for document incidences in incidencias_documentos,
' plus lookups of archived incidences, workflow states, function names and folders. Each function
' assembles the text in a StringBuilder, embeds values through the DBCentral QueryLiteral helpers
' and wraps the text in a DBCentral command, which the caller executes and disposes. Incidence
' rows are keyed by id_expediente, id_documento and num_incidencia. The insert takes the number
' from its caller, and dbCmdSelectNumIncidenciaDocumento reads the current highest one. Closing an
' incidence only stamps fecha_baja, which is what the open counts test; shorter overloads pass -1
' to mean no filter.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Generic

Imports Generic.Log
Imports Generic.Log.Server.LogServer
Imports Generic.FileCompressor
Imports Generic.FicherosPDF
Imports Generic.FicherosImagen
Imports Generic.Strings.Server
Imports Generic.Databases
Imports Generic.Databases.Server.DBRowReader
Imports Generic.Databases.Server.ScriptExecutor

Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.DatosIncidencias
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Differences

Imports System.IO.Compression

Partial Public Module Consultas

    Public Function dbCmdSelectIncidenciasDocumento(iIdExpediente As Integer, iIdDocumento As Integer, iIdIdioma As Integer) As IDbCommand

        Dim sQuery As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            ' The capacity given to each StringBuilder is only an initial size hint; the builder
            ' grows when the text is longer, so these numbers need no change when a clause is
            ' added.
            sQuery = New StringBuilder(951)
            ' Lists every incidence of one document, open and closed alike, since nothing filters
            ' on Fecha_Baja; Retiene comes from the incidence type and the title from the
            ' per-language table.
            sQuery.Append("Select incidencias_documentos.Num_Incidencia , incidencias_documentos.Id_Incidencia ")
            sQuery.Append(", incidencias_documentos.Fecha_Alta , incidencias_documentos.Fecha_Baja ")
            sQuery.Append(", Tipos_Incidencias_Incidencias_idiomas.Titulo As Tipo_Incidencia , incidencias_documentos.Texto ")
            sQuery.Append(", Tipos_Incidencias_Incidencias.Retiene ")
            ' With TORNERA set, the result has no Alta column, so callers must check that
            ' the column exists before reading it. Ultima_Modificacion is present either way.
            If Constantes.TORNERA = True Then
                sQuery.Append(",  incidencias_documentos.Ultima_Modificacion_Usuario As Ultima_Modificacion ")
            Else
                sQuery.Append(",  incidencias_documentos.Ultima_Modificacion_Usuario As Ultima_Modificacion, incidencias_documentos.Alta_Incidencia_Usuario As Alta ")
            End If
            ' The first join is parenthesised so the second join applies to its result. The
            ' language condition in WHERE keeps one title row per incidence when the type has a
            ' single title in that language; otherwise the incidence appears once per title.
            sQuery.Append(" FROM (incidencias_documentos ")
            sQuery.Append(" INNER JOIN Tipos_Incidencias_Incidencias On incidencias_documentos.id_incidencia ")
            sQuery.Append("= Tipos_Incidencias_Incidencias.Id_Incidencia) ")
            sQuery.Append(" INNER JOIN Tipos_Incidencias_Incidencias_Idiomas ON Tipos_Incidencias_Incidencias.Id_Incidencia=Tipos_Incidencias_Incidencias_Idiomas.Id_Incidencia ")
            sQuery.Append(" ")
            sQuery.Append("WHERE Tipos_Incidencias_Incidencias_Idiomas.Id_idioma=" & iIdIdioma.ToString)
            ' Each condition sits in its own parentheses, and the closing parenthesis of one is
            ' emitted at the start of the next append, so moving a clause means moving its
            ' parentheses with it.
            sQuery.Append(" And ( incidencias_documentos.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sQuery.Append(") And ( incidencias_documentos.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            sQuery.Append(") ")

            dbCmd = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            ' The catch disposes any command already created, writes the exception to the log file
            ' and throws a new LogSavedException, so callers see that type rather than the
            ' original; every function in this module ends with the same log-then-throw step.
            Throw New LogSavedException()
        Finally
            sQuery = Nothing
        End Try

        Return dbCmd

    End Function

    Public Function dbCmdSelectIncidenciasAntiguas(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand

        Dim sQuery As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sQuery = New StringBuilder(251)
            ' Reads archived incidences together with the expedient code through a comma join
            ' whose link is the first WHERE condition; d.* returns whatever columns
            ' documentos_incidencias_antiguas holds, so readers should go by column name.
            sQuery.Append("Select e.Expediente_Codigo,d.*  ")
            sQuery.Append("FROM documentos_incidencias_antiguas d, expedientes e ")
            sQuery.Append("WHERE d.id_Expediente=e.id_expediente")
            sQuery.Append(" And d.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            ' -1 is the sentinel for all documents: with iIdDocumento = 7 the document filter is
            ' added, and with -1 every archived row of the expedient is returned.
            If iIdDocumento <> -1 Then
                sQuery.Append(" And d.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sQuery = Nothing
        End Try

        Return dbCmd

    End Function

    Public Function dbCmdSelectIncidenciasAntiguas(iIdExpediente As Integer) As IDbCommand
        Try
            ' Delegates with -1 so no document filter is added; a LogSavedException from the inner
            ' call is caught here too, logged again and replaced by a new one.
            Return dbCmdSelectIncidenciasAntiguas(iIdExpediente, -1)
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    Public Function dbCmdInsertIncidenciasDocumento(iIdExpediente As Integer, iIdDocumento As Integer, iNumIncidencia As Integer, iIdIncidencia As Integer, sTexto As String, sUsuario As String) As IDbCommand

        Dim sQuery As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sQuery = New StringBuilder(668)
            ' One timestamp is taken so that fecha_alta and ultima_modificacion_fecha of the new
            ' row are identical; fecha_baja is not listed, so the row starts with that column's
            ' default.
            Dim dtFechaUltimoCambio As DateTime = Now

            ' The value list must stay aligned with the nine columns named here: sUsuario is
            ' written twice, as last modifier and as creator, and the same date fills fecha_alta
            ' and ultima_modificacion_fecha. num_incidencia is not computed here; whether a
            ' duplicate number for the same document is accepted depends on the table's
            ' constraints.
            sQuery.Append("INSERT INTO incidencias_documentos ( id_expediente , id_documento , ")
            sQuery.Append("num_incidencia , id_incidencia , fecha_alta , texto , ultima_modificacion_usuario, Alta_Incidencia_Usuario ")
            sQuery.Append(", ultima_modificacion_fecha ) VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumIncidencia) & " ")
            sQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIncidencia) & " , " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimoCambio) & " ")
            sQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sTexto) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & "  ")
            sQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimoCambio) & " ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sQuery = Nothing
        End Try

        Return dbCmd

    End Function

    Public Function dbCmdUpdateIncidenciasDocumento(iIdExpediente As Integer, iIdDocumento As Integer, iNumIncidencia As Integer, iIdIncidencia As Integer, sTexto As String, sUsuario As String) As IDbCommand

        Dim sQuery As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sQuery = New StringBuilder(635)
            Dim dtFechaUltimoCambio As DateTime = Now

            ' Rewrites the type and text of one incidence and stamps the modification date and
            ' user; fecha_alta, fecha_baja and the creating user are left untouched, so editing a
            ' closed incidence keeps it closed.
            sQuery.Append("UPDATE incidencias_documentos Set id_incidencia = ")
            sQuery.Append(iIdIncidencia)
            sQuery.Append(" , texto ")
            sQuery.Append("= " & Database.Item("DBCentral").QueryLiteral.FromString(sTexto) & " , ultima_modificacion_fecha ")
            sQuery.Append("= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimoCambio) & " , ultima_modificacion_usuario ")
            sQuery.Append("= " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            ' The WHERE uses the full key, so at most one row changes when that key is unique;
            ' when no row matches, the update simply affects zero rows.
            sQuery.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " And ")
            sQuery.Append("ID_DOCUMENTO = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " And num_incidencia ")
            sQuery.Append("= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumIncidencia) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sQuery = Nothing
        End Try

        Return dbCmd

    End Function

    Public Function dbCmdUpdateBajaIncidenciaDocumento(iIdExpediente As Integer, iIdDocumento As Integer, iNumIncidencia As Integer, dtFechaDesactivacion As DateTime, sUsuario As String, iTipoIncidencia As Integer) As IDbCommand

        Dim sQuery As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sQuery = New StringBuilder(509)

            Dim dtFechaUltimoCambio As DateTime = Now

            ' The closing date comes from the caller while the modification stamp is Now, so a
            ' back-dated closure still records when it was actually made.
            sQuery.Append("UPDATE incidencias_documentos Set fecha_baja = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaDesactivacion) & " ")
            sQuery.Append(", ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimoCambio) & " , ")
            sQuery.Append("ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sQuery.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " And ")
            ' The document clause ends without a trailing space, which is why each optional clause
            ' below begins with one.
            sQuery.Append("ID_DOCUMENTO = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' -1 on either argument drops that filter. With iNumIncidencia = -1 and
            ' iTipoIncidencia = 5, every type-5 incidence of the document is closed. With both at
            ' -1, all of the document's incidences get this fecha_baja, including already closed
            ' ones, whose earlier date is overwritten.
            If iNumIncidencia <> -1 Then
                sQuery.Append(" And num_incidencia ")
                sQuery.Append("= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumIncidencia) & " ")
            End If
            If iTipoIncidencia <> -1 Then
                sQuery.Append(" And id_incidencia ")
                sQuery.Append("= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iTipoIncidencia) & " ")
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sQuery = Nothing
        End Try

        Return dbCmd

    End Function

    Public Function dbCmdUpdateBajaIncidenciaDocumento(iIdExpediente As Integer, iIdDocumento As Integer, iNumIncidencia As Integer, dtFechaDesactivacion As DateTime, sUsuario As String) As IDbCommand
        Try
            ' Passes -1 for the type so only the number filters; a caller that also passes -1 as
            ' the number closes every incidence of the document.
            Return dbCmdUpdateBajaIncidenciaDocumento(iIdExpediente, iIdDocumento, iNumIncidencia, dtFechaDesactivacion, sUsuario, -1)
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Function

    Public Function dbCmdUpdateAltaIncidenciaDocumento(iIdExpediente As Integer, iIdDocumento As Integer, iNumIncidencia As Integer, sUsuario As String) As IDbCommand

        Dim sQuery As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sQuery = New StringBuilder(509)

            Dim dtFechaUltimoCambio As DateTime = Now

            ' Reopens one incidence: fecha_baja is cleared, so the open counts include it again,
            ' and fecha_alta is reset to the current time, replacing the original opening date;
            ' the modification stamp shares that same timestamp.
            sQuery.Append("UPDATE incidencias_documentos Set fecha_alta = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimoCambio) & " ")
            sQuery.Append(", fecha_baja = null ")
            sQuery.Append(", ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaUltimoCambio) & " , ")
            sQuery.Append("ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sQuery.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " And ")
            sQuery.Append("ID_DOCUMENTO = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " And num_incidencia ")
            sQuery.Append("= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumIncidencia) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sQuery = Nothing
        End Try

        Return dbCmd

    End Function

    Public Function dbCmdSelectNumIncidenciaDocumento(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand

        Dim sQuery As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sQuery = New StringBuilder(244)
            ' Returns one row holding the highest number used on the document, closed incidences
            ' included. With numbers 1, 2 and 4 it returns 4. With no incidences the aggregate is
            ' NULL, so a reader must handle DBNull before doing arithmetic with it. Numbers of
            ' deleted rows no longer count.
            sQuery.Append("Select max ( num_incidencia ) ")
            sQuery.Append("FROM incidencias_documentos ")
            sQuery.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " And ")
            sQuery.Append("ID_DOCUMENTO = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sQuery = Nothing
        End Try

        Return dbCmd

    End Function

    Public Function dbCmdSelectNombreFuncion(iIdFuncion As Integer, iIdIdioma As Integer) As IDbCommand

        Dim sQuery As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sQuery = New StringBuilder(244)
            ' Looks up the Nombre of a function in one language; no row comes back when the pair
            ' is absent, and several when the table holds duplicates for it.
            sQuery.Append("Select Nombre ")
            sQuery.Append("FROM tipos_documentos_funciones_colegiados ")
            sQuery.Append("WHERE id_funcion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFuncion) & " And ")
            sQuery.Append("id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sQuery = Nothing
        End Try

        Return dbCmd

    End Function

    Public Function dbCmdSelectNumIncidenciasAbiertasDocumento(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand

        Dim sQuery As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sQuery = New StringBuilder(244)
            ' Always yields exactly one row: with three incidences of which one has Fecha_Baja
            ' set, NumIncidenciasAbiertas is 2, and with none open it is 0.
            sQuery.Append("Select count ( num_incidencia ) As NumIncidenciasAbiertas ")
            sQuery.Append("FROM incidencias_documentos ")
            sQuery.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sQuery.Append(" And ID_DOCUMENTO = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            sQuery.Append(" And Fecha_Baja Is null")
            dbCmd = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sQuery = Nothing
        End Try

        Return dbCmd

    End Function

    Public Function dbCmdSelectNumIncidenciasAbiertasDocumento(iIdExpediente As Integer) As IDbCommand

        Dim sQuery As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sQuery = New StringBuilder(244)
            ' Groups by document, so a document whose incidences are all closed, or that has none,
            ' produces no row at all rather than a zero count; a missing document therefore means
            ' zero open incidences.
            sQuery.Append("Select id_expediente,id_documento,count ( num_incidencia ) As NumIncidenciasAbiertas ")
            sQuery.Append("FROM incidencias_documentos ")
            sQuery.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sQuery.Append(" And Fecha_Baja Is null")
            sQuery.Append(" GROUP BY id_expediente,id_documento ")
            dbCmd = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sQuery = Nothing
        End Try

        Return dbCmd

    End Function

    'retorna la suma de los estados en el que el documento esta preparado para ser retirado 
    ' 20 documento_no_retirado
    Public Function dbCmdSelectDocumentoPreparadoParaRetirar(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand
        Dim sQuery As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sQuery = New StringBuilder(244)
            ' Counts rather than tests, so the single row holds 0 when the document has no open
            ' row in that state and can exceed 1 when several such rows are open.
            sQuery.Append(" Select Count(id_Estado_documento) As Preparado ")
            sQuery.Append(" FROM Documentos INNER JOIN estados_documentos ")
            sQuery.Append(" On Documentos.Id_Objeto_Unico_WorkFlow = estados_documentos.Id_Objeto_Unico_WorkFlow ")
            ''estado_no_retirado
            sQuery.Append(" WHERE (((estados_documentos.Id_Estado_Documento)=" & 20 & ") ")
            sQuery.Append(" And ((estados_documentos.Fecha_Final) Is Null) ")
            '1=ESTADO ACTIVO (AUN NO SE HA KITADO DE ESE ESTADO)
            sQuery.Append(" And ((id_expediente) = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " )")
            sQuery.Append(" And ((id_documento) = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ))")
            dbCmd = Database.Item("DBCentral").NewCommand(sQuery.ToString)
        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sQuery = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Esta consulta selecciona el último visador de un documento
    ''' </summary>
    Friend Function dbCmdSelectVisador(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand
        Try

            ' Chooses the statement by provider. On SQL Server the command matches a longer list
            ' of state ids and also returns Id_Nombre_Usuario. Other providers get a narrower
            ' query with only Id_Estado_Documento, so a caller reading Id_Nombre_Usuario has to
            ' check that the column is present.
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SQLServer Then
                Return dbCmdSelectVisadorSqlServer(iIdExpediente, iIdDocumento)
            Else
                Return dbCmdSelectVisadorOleDB(iIdExpediente, iIdDocumento)
            End If

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Esta consulta selecciona el último visador de un documento
    ''' </summary>
    Public Function dbCmdSelectVisadorSqlServer(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand
        Dim sQuery As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sQuery = New StringBuilder(1066)
            'CONSULTAR SI EL EXPEDIENTE TIENE EL ESTADO VISADO AUN ACTIVE

            sQuery.Append(" Select  TOP 1 Id_Estado_Documento, Id_Nombre_Usuario")
            ' The LEFT OUTER JOIN keeps the row when Id_Visador has no matching SEG_Usuarios
            ' entry, and in that case Id_Nombre_Usuario is null.
            sQuery.Append(" FROM Documentos INNER JOIN ")
            sQuery.Append(" Estados_Documentos On Documentos.Id_Objeto_Unico_WorkFlow = Estados_Documentos.Id_Objeto_Unico_WorkFlow LEFT OUTER JOIN ")
            sQuery.Append(" SEG_Usuarios On Documentos.Id_Visador = SEG_Usuarios.Id_Entidad ")
            sQuery.Append(" WHERE ")
            ' The outer parentheses around the OR list make the AND conditions below apply to the
            ' whole list. Without them those conditions would bind only to the last state id, and
            ' rows in the other states would escape the document, expedient and open-state
            ' filters.
            sQuery.Append("(( estados_documentos.id_estado_documento =" & 9 & ")" & _
                      " Or ( estados_documentos.id_estado_documento =" & 7 & ")  ")
            sQuery.Append(" Or ( estados_documentos.id_estado_documento =" & 6 & ") Or ( estados_documentos.id_estado_documento =" & 24 & ")  ")
            sQuery.Append(" Or ( estados_documentos.id_estado_documento =" & 25 & ")  Or ( estados_documentos.id_estado_documento =" & 26 & ")  ")
            sQuery.Append(" Or ( estados_documentos.id_estado_documento =" & 30 & ")  Or ( estados_documentos.id_estado_documento =" & 27 & ")   ")
            sQuery.Append(" Or ( estados_documentos.id_estado_documento =" & 29 & ")  Or ( estados_documentos.id_estado_documento =" & 28 & ") )  ")
            sQuery.Append(" And ( documentos.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & ") ")
            sQuery.Append(" And ( Documentos.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & ") ")
            '1=ESTADO ACTIVO (AUN NO SE HA KITADO DE ESE ESTADO)
            sQuery.Append(" And estados_documentos.FECHA_FINAL Is NULL ")
            ' TOP 1 with this ordering picks the matching open state that started most recently;
            ' no row comes back when there is none, and among equal fecha_inicial values the
            ' choice is left to the database.
            sQuery.Append(" ORDER BY   estados_documentos.fecha_inicial DESC ")
            dbCmd = Database.Item("DBCentral").NewCommand(sQuery.ToString)
        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sQuery = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Esta consulta selecciona el último visador de un documento
    ''' </summary>
    Public Function dbCmdSelectVisadorOleDB(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand
        Dim sQuery As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sQuery = New StringBuilder(563)
            'CONSULTAR SI EL EXPEDIENTE TIENE EL ESTADO VISADO AUN ACTIVE

            sQuery.Append(" Select  TOP 1 Id_Estado_Documento ")
            sQuery.Append(" FROM documentos INNER JOIN estados_documentos  ")
            sQuery.Append(" On documentos.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow   ")
            sQuery.Append(" WHERE ")
            ' Same shape as the SQL Server variant but limited to three state ids and without the
            ' user join; the grouping parentheses serve the same purpose.
            sQuery.Append("(( estados_documentos.id_estado_documento =" & 9 & ")" & _
                      " Or ( estados_documentos.id_estado_documento =" & 7 & ")  ")
            sQuery.Append(" Or ( estados_documentos.id_estado_documento =" & 6 & ") )  ")
            sQuery.Append(" And ( documentos.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            sQuery.Append(") And ( Documentos.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            '1=ESTADO ACTIVO (AUN NO SE HA KITADO DE ESE ESTADO)
            sQuery.Append(") And estados_documentos.FECHA_FINAL Is NULL ")
            sQuery.Append(" ORDER BY  estados_documentos.fecha_inicial DESC ;")
            dbCmd = Database.Item("DBCentral").NewCommand(sQuery.ToString)
        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally
            sQuery = Nothing
        End Try
        Return dbCmd
    End Function


    Public Function dbCmdDeleteIncidenciaDocumento(iIdExpediente As Integer, iIdDocumento As Integer, iNumIncidencia As Integer) As IDbCommand

        Dim sQuery As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sQuery = New StringBuilder(315)
            ' Removes the row outright, unlike the baja update, which only stamps fecha_baja. If
            ' the deleted incidence held the highest number, dbCmdSelectNumIncidenciaDocumento
            ' then reports a lower maximum: deleting 3 from 1, 2, 3 makes it return 2.
            sQuery.Append("DELETE ")
            sQuery.Append("FROM incidencias_documentos ")
            sQuery.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sQuery.Append("And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " And num_incidencia ")
            sQuery.Append("= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumIncidencia) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sQuery = Nothing
        End Try

        Return dbCmd

    End Function

    Public Function dbCmdSelectCarpetaUltimoDocumentoNoEnvioCompleto(iIdExpediente As Integer) As IDbCommand

        Dim sQuery As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sQuery = New StringBuilder(374)

            ' Returns the highest folder id of the expedient that holds at least one document with
            ' enviocompleto = 0. For folders 1 and 3 where only folder 1 has such a document, the
            ' result is 1; it is NULL when no folder qualifies.
            sQuery.Append("Select max ( carpetas.id_carpeta ) As icarpeta ")
            sQuery.Append("FROM carpetas ")
            ' The join matches on both expedient and folder id, so documents are paired only with
            ' folders of their own expedient.
            sQuery.Append("INNER JOIN documentos On carpetas.id_expediente ")
            sQuery.Append("= documentos.id_expediente And carpetas.id_carpeta = documentos.id_carpeta ")
            sQuery.Append("WHERE ( carpetas.id_expediente = ")
            sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sQuery.Append(" ) And ( documentos.enviocompleto ")
            sQuery.Append("= 0 ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sQuery = Nothing
        End Try

        Return dbCmd

    End Function

End Module
