' Builds, without running them, the SQL commands that read and write estudios_seguridad_salud rows
' on the DBCentral database, with their tipos_fases_ss descriptions and their child rows in
' estudios_seguridad_salud_autores and estudios_seguridad_salud_colegiados. Each function puts the
' SQL text together in a StringBuilder, writes values either through DBCentral's QueryLiteral or
' as plain integer text, wraps the text with NewCommand, and returns the IDbCommand. The caller
' must then run and dispose that command. A study row is identified by expediente, fase and order,
' and its autores and colegiados rows carry the same three values, with the order in a column
' named num_orden instead of id_orden. When a function fails, it passes the exception to
' SaveErrorInLogFile and throws a new LogSavedException in its place.
Imports System.Text
Imports Generic.Log.Server
Imports Generic.Databases

Partial Public Module Consultas

#Region "Estudio de Seguridad y Salud"

    ''' <summary>
    ''' Returns one row per plant type that has a name in language iIdIdioma, with its date range.
    ''' The inner join leaves out any type that has no row for that language. The Integer is widened
    ''' with CDbl before it goes to FromNumber.
    ''' </summary>
    Friend Function dbCmdSelectTiposPlantas(ByVal iIdIdioma As Integer) As IDbCommand
        Dim msSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            msSQL = New StringBuilder

            msSQL.Append("Select TIPOS_Baremacion_Plantas.Id_Tipo_Planta, TIPOS_Baremacion_Plantas.Fecha_Inicial, TIPOS_Baremacion_Plantas.Fecha_Final, ")
            msSQL.Append("TIPOS_Baremacion_Plantas_Idiomas.Nombre ")
            msSQL.Append("FROM TIPOS_Baremacion_Plantas ")
            msSQL.Append("INNER JOIN TIPOS_Baremacion_Plantas_Idiomas On TIPOS_Baremacion_Plantas.Id_Tipo_Planta = TIPOS_Baremacion_Plantas_Idiomas.Id_Tipo_Planta ")
            msSQL.Append("WHERE TIPOS_Baremacion_Plantas_Idiomas.Id_Idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdIdioma)))

            ' NewCommand only wraps the text in a command. Nothing runs until the caller executes
            ' the returned object, and from then on the caller is responsible for it.
            dbCmd = Database.Item("DBCentral").NewCommand(msSQL.ToString)

            Return dbCmd

        Catch ex As Exception
            ' On failure no command is returned, so a command that was already created is disposed
            ' here and is not left open.
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' The original exception reaches only the log file. The LogSavedException thrown next
            ' is built with no arguments, so callers learn only that a failure was logged.
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Runs on success and on failure. It only drops the local reference to the builder and
            ' leaves the returned command untouched.
            msSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Produces a single value: the number of estudios_seguridad_salud rows for the expediente and
    ''' fase, not the largest id_orden. For example, three rows with id_orden 1, 2 and 5 give 3.
    ''' </summary>
    Public Function dbCmdSelectMaxNumeroOrden(ByVal iIdExpediente As Integer, ByVal iIdFase As Integer) As IDbCommand
        Dim msSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            ' The capacity argument only presizes the builder. Longer text still grows it, so the
            ' number does not need to match the final length.
            msSQL = New StringBuilder(222)
            msSQL.Append("Select count ( * ) ")
            msSQL.Append("FROM estudios_seguridad_salud ")
            msSQL.Append("WHERE id_expediente = ")
            ' The Integer arguments are appended directly as decimal text, not through
            ' QueryLiteral. An expediente of 7 gives "id_expediente = 7".
            msSQL.Append(iIdExpediente)
            msSQL.Append(" And id_fase_SS = ")
            msSQL.Append(iIdFase)
            msSQL.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(msSQL.ToString)

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            msSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the document, author type, text and entry date of the study row matched by
    ''' expediente, fase and order. It also records the user and the current time as the last
    ''' modification. Its parameter order differs from dbCmdInsertFaseESS, where iIdTipoAutor comes
    ''' before sTexto, so each call must follow its own signature.
    ''' </summary>
    Public Function dbCmdUpdateEstudio_Seguridad_Salud(ByVal iIdExpediente As Integer, ByVal iIdFaseESS As Integer, ByVal iNumeroOrden As Integer, ByVal iIdDocumento As Integer, ByVal sTexto As String, ByVal sUsuario As String, ByVal dtFechaEntrada As Date, ByVal iIdTipoAutor As Integer) As IDbCommand
        Dim msSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            msSQL = New StringBuilder(752)

            msSQL.Append("UPDATE estudios_seguridad_salud Set id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            msSQL.Append(" , ")
            msSQL.Append("id_tipo_autor = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoAutor))
            msSQL.Append(" , textodescriptivo = ")
            ' sTexto and sUsuario go in through FromString, which turns each string into a literal
            ' in DBCentral's SQL.
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sTexto))
            msSQL.Append(", fecha_entrada ")
            msSQL.Append("= ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntrada))
            msSQL.Append(" , ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            ' Now is read from the clock of the machine running this code, not from the database
            ' server.
            msSQL.Append(", ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))

            msSQL.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            msSQL.Append(" And id_fase_ss = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFaseESS))
            msSQL.Append(" And ")
            ' In this table the order column is ID_ORDEN. The autores and colegiados statements
            ' match the same value against num_orden.
            msSQL.Append("ID_ORDEN = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroOrden))
            msSQL.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(msSQL.ToString)


            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            msSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Changes the author type and name of one author of one study row. All four of expediente,
    ''' fase, num_orden and id_autor must match, so an id_autor that is not stored for that row
    ''' leaves the table unchanged.
    ''' </summary>
    Public Function dbCmdUpdateEstudio_Seguridad_Salud_Autores(ByVal iIdExpediente As Integer, ByVal iIdFase As Integer, ByVal iNumeroOrden As Integer, ByVal iIdAutor As Integer, ByVal iIdTipoAutor As Integer, ByVal sNombreAutor As String, ByVal sUsuario As String) As IDbCommand
        Dim msSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            msSQL = New StringBuilder(788)

            ' The key columns appear only in the WHERE clause, so this command cannot move an
            ' author to another study row or change its id_autor.
            msSQL.Append("UPDATE estudios_seguridad_salud_autores Set id_tipo_autor = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoAutor) & " ")
            msSQL.Append(", nombre_autor = ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNombreAutor))
            msSQL.Append(", ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            msSQL.Append(", ultima_modificacion_usuario = ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            msSQL.Append(" ")
            msSQL.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            msSQL.Append(" And id_fase_ss = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFase))
            msSQL.Append(" And num_orden ")
            msSQL.Append("= ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroOrden))
            msSQL.Append(" And id_autor = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAutor))
            msSQL.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(msSQL.ToString)

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            msSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adds one study row. The column list and the VALUES list must stay in step, in this order:
    ''' expediente, fase, order, document, author type, text, entry date, user, modification time.
    ''' </summary>
    Public Function dbCmdInsertFaseESS(ByVal iIdExpediente As Integer, ByVal iIdFaseSS As Integer, ByVal iNumeroOrden As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoAutor As Integer, ByVal sTexto As String, ByVal sUsuario As String, ByVal dtFechaEntrada As DateTime) As IDbCommand
        Dim msSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            msSQL = New StringBuilder(820)

            msSQL.Append("INSERT INTO estudios_seguridad_salud ( id_expediente , id_fase_ss, ")
            msSQL.Append("Id_Orden , id_documento, id_tipo_autor, textoDescriptivo, fecha_entrada ")
            msSQL.Append(", ultima_modificacion_usuario, ultima_modificacion_fecha ")
            msSQL.Append(") VALUES ( ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            msSQL.Append(" , ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFaseSS))
            msSQL.Append(", ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroOrden))
            msSQL.Append(", ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            msSQL.Append(", ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoAutor))
            msSQL.Append(", ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sTexto))
            msSQL.Append(", ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntrada) & " ")
            ' The user goes into ultima_modificacion_usuario, and the next value, Now, goes into
            ' ultima_modificacion_fecha, matching the column list above.
            msSQL.Append(" , " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            msSQL.Append(", ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            msSQL.Append(")")

            dbCmd = Database.Item("DBCentral").NewCommand(msSQL.ToString)

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            msSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adds one colegiado with its percentage to a study row. The row refers to its study only by
    ''' carrying the same expediente, fase and order values. iPorcentaje is an Integer, so only
    ''' whole percentages can be stored.
    ''' </summary>
    Public Function dbCmdInsertColegiadosDeFaseESS(ByVal iIdExpediente As Integer, ByVal iIdFaseSS As Integer, ByVal iNumeroOrden As Integer, ByVal iIdColegiado As Integer, ByVal iPorcentaje As Integer, ByVal sUsuario As String) As IDbCommand
        Dim msSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            msSQL = New StringBuilder(604)

            ' Seven columns are listed, and seven values follow, in the same order.
            msSQL.Append("INSERT INTO estudios_seguridad_salud_colegiados ( id_expediente ")
            msSQL.Append(", id_fase_ss , num_orden , id_colegiado , porcentaje , ultima_modificacion_usuario ")
            msSQL.Append(", ultima_modificacion_fecha ) VALUES ( ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            msSQL.Append(" , ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFaseSS))
            msSQL.Append(" ")
            msSQL.Append(", ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroOrden))
            msSQL.Append(" , ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            msSQL.Append(" , ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iPorcentaje))
            msSQL.Append(" , ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            msSQL.Append(" , ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            msSQL.Append(" )  ")

            dbCmd = Database.Item("DBCentral").NewCommand(msSQL.ToString)

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            msSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adds one author to a study row, keyed by expediente, fase, num_orden and id_autor.
    ''' </summary>
    Public Function dbCmdInsertEstudio_Seguridad_Salud_Autores(ByVal iIdExpediente As Integer, ByVal iIdFase As Integer, ByVal iNumeroOrden As Integer, ByVal iIdAutor As Integer, ByVal iIdTipoAutor As Integer, ByVal sNombreAutor As String, ByVal sUsuario As String) As IDbCommand
        Dim msSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            msSQL = New StringBuilder(711)

            ' Unlike the other inserts, this column list puts ultima_modificacion_fecha before
            ' ultima_modificacion_usuario. The values follow that order, Now and then sUsuario, so
            ' changing one list without the other would put the user name into the date column.
            msSQL.Append("INSERT INTO estudios_seguridad_salud_autores ( id_expediente , id_fase_ss ")
            msSQL.Append(", num_orden , id_autor , id_tipo_autor , nombre_autor , ultima_modificacion_fecha ")
            msSQL.Append(", ultima_modificacion_usuario ) VALUES ( ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            msSQL.Append(" , ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFase))
            msSQL.Append(" ")
            msSQL.Append(", ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroOrden))
            msSQL.Append(" , ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAutor))
            msSQL.Append(" , ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoAutor))
            msSQL.Append(" , ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNombreAutor))
            msSQL.Append(" , ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            msSQL.Append(" , ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            msSQL.Append(" ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(msSQL.ToString)
            Return dbCmd
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            msSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Changes only the percentage and the audit columns of one colegiado row. The key is
    ''' expediente, fase, num_orden and id_colegiado, and none of these can be changed through this
    ''' command.
    ''' </summary>
    Public Function dbCmdUpdateEstudio_Seguridad_Salud_Colegiados(ByVal iIdExpediente As Integer, ByVal iIdFase As Integer, ByVal iNumeroOrden As Integer, ByVal iIdColegiado As Integer, ByVal iPorcentaje As Integer, ByVal sUsuario As String) As IDbCommand
        Dim msSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            msSQL = New StringBuilder(717)

            ' The percentage is written through FromNumber, like the key values in the WHERE
            ' clause.
            msSQL.Append("UPDATE estudios_seguridad_salud_colegiados Set porcentaje = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iPorcentaje) & " ")
            msSQL.Append(", ultima_modificacion_fecha = ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            msSQL.Append(" , ultima_modificacion_usuario ")
            msSQL.Append("= ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            msSQL.Append(" ")
            msSQL.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            msSQL.Append(" And id_fase_ss = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFase))
            msSQL.Append(" And num_orden ")
            msSQL.Append("= ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroOrden))
            msSQL.Append(" And id_colegiado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            msSQL.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(msSQL.ToString)

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            msSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Selects the study row that matches all four of document, expediente, order and fase. The
    ''' values are appended as plain decimal text, and the key columns id_orden, id_fase_ss and
    ''' id_documento come back with the other columns.
    ''' </summary>
    Public Function dbCmdSelectFaseESS(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iNumeroOrden As Integer, ByVal iFase As Integer) As IDbCommand
        Dim msSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            msSQL = New StringBuilder(372)
            msSQL.Append("Select id_orden , id_fase_ss , id_documento , id_tipo_autor , textoDescriptivo ")
            msSQL.Append("FROM estudios_seguridad_salud ")
            msSQL.Append("WHERE id_documento = ")
            msSQL.Append(iIdDocumento)
            msSQL.Append(" ")
            msSQL.Append("And id_expediente = ")
            msSQL.Append(iIdExpediente)
            msSQL.Append(" ")
            msSQL.Append("And id_orden = ")
            msSQL.Append(iNumeroOrden)
            msSQL.Append(" ")
            msSQL.Append("And id_fase_SS = ")
            msSQL.Append(iFase)
            msSQL.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(msSQL.ToString)

            Return dbCmd
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            msSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the authors of one study row by expediente, fase and num_orden. There is no ORDER BY,
    ''' so the database decides the row order.
    ''' </summary>
    Public Function dbCmdSelectAutoresDeFaseSS(ByVal iExpediente As Integer, ByVal iFase As Integer, ByVal iNumeroOrden As Integer) As IDbCommand
        Dim msSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            msSQL = New StringBuilder(189)
            msSQL.Append("Select id_autor , nombre_autor, Id_Tipo_Autor ")
            msSQL.Append("FROM estudios_seguridad_salud_autores ")
            msSQL.Append("WHERE num_orden = ")
            ' Unlike dbCmdSelectFaseESS, this query writes its filter values through
            ' QueryLiteral.FromNumber.
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroOrden))
            msSQL.Append(" ")
            msSQL.Append("And Id_Expediente = ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iExpediente))
            msSQL.Append(" ")
            msSQL.Append("And Id_Fase_SS = ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iFase))
            msSQL.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(msSQL.ToString)

            Return dbCmd
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            msSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists every study row of one expediente for one document, each with the Abreviatura and
    ''' descripcion of its fase from tipos_fases_ss.
    ''' </summary>
    Public Function dbCmdSelectFasesESSExpediente(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim msSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            msSQL = New StringBuilder(658)

            msSQL.Append("Select ess.id_fase_ss, tfs.Abreviatura , tfs.descripcion, ess.Id_Orden, ")
            msSQL.Append(" ess.textodescriptivo,ess.Fecha_Entrada,ess.Fecha_Visado")
            ' The comma join, together with the id_fase_ss equality below, works as an inner join.
            ' A study row whose fase has no tipos_fases_ss row is not returned.
            msSQL.Append(" FROM estudios_seguridad_salud As ess , tipos_fases_ss As tfs ")
            msSQL.Append("WHERE ess.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            msSQL.Append(" And ess.id_fase_ss = tfs.id_fase_ss")
            msSQL.Append(" And ess.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' Sorts by fase and then by order. Rows with (fase, order) of (2,1), (1,3) and (1,1)
            ' come back as (1,1), (1,3), (2,1).
            msSQL.Append(" ORDER BY ess.Id_fase_ss, ess.Id_orden")

            dbCmd = Database.Item("DBCentral").NewCommand(msSQL.ToString)

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            msSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Chooses the SQL form from DBCentral's provider. SQL Server gets the COALESCE form, and every
    ''' other provider gets the Access-style IIF/ISNULL form. The two forms return the same four
    ''' columns.
    ''' </summary>
    Friend Function dbCmdSelectColegiadosDeFaseESS(ByVal iExpediente As Integer, ByVal iFase As Integer, ByVal NumeroOrden As Integer) As IDbCommand
        Try
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SQLServer Then
                Return dbCmdSelectColegiadosDeFaseESSSqlServer(iExpediente, iFase, NumeroOrden)
            Else
                Return dbCmdSelectColegiadosDeFaseESSOleDB(iExpediente, iFase, NumeroOrden)
            End If
        Catch ex As Exception
            ' The chosen builder has already logged its own failure and thrown a
            ' LogSavedException. This handler passes that exception to SaveErrorInLogFile too,
            ' then throws a new LogSavedException.
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds the colegiados query in Access SQL syntax. Every join is a LEFT JOIN, so a colegiado
    ''' row is returned even when arq_colegiados or the entity tables have no match, and then nombre
    ''' and nif are null. The nested parentheses are how this syntax chains joins across more than
    ''' two tables.
    ''' </summary>
    Public Function dbCmdSelectColegiadosDeFaseESSOleDB(ByVal iIdExpediente As Integer, ByVal iIdFase As Integer, ByVal iNumeroOrden As Integer) As IDbCommand
        Dim msSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            msSQL = New StringBuilder(1211)
            msSQL.Append("Select  estudios_seguridad_salud_colegiados.id_colegiado ")
            ' nombre is the organism's name when the person's nombre is null. Otherwise it is
            ' nombre, apellido1 and apellido2 joined by single spaces, with each null surname
            ' replaced by a space. For 'Ana', 'Ruiz' and a null apellido2, the result is 'Ana
            ' Ruiz' followed by two spaces.
            msSQL.Append(" , iif ( isnull ( [dep].[nombre] ) , ")
            msSQL.Append("[ORGANISMOS].[NOMBRE] , iif ( isnull ( [dep].[nombre] ) , ' ' , [dep].[nombre] ")
            msSQL.Append(") +' '+IIF ( isnull ( [dep].[apellido1] ) , ' ' , [dep].[apellido1] ) ")
            msSQL.Append("+' '+IIF ( isnull ( [dep].[apellido2] ) , ' ' , [dep].[apellido2] ) ")
            msSQL.Append(") AS nombre, datos_entidades_entidades.nif, estudios_seguridad_salud_colegiados.porcentaje ")
            msSQL.Append("FROM ( ( ( estudios_seguridad_salud_colegiados ")
            msSQL.Append("LEFT JOIN arq_colegiados ON estudios_seguridad_salud_colegiados.id_colegiado ")
            msSQL.Append("= arq_colegiados.id_colegiado ) ")
            msSQL.Append("LEFT JOIN datos_entidades_entidades ON arq_colegiados.id_entidad = datos_entidades_entidades.id_entidad ")
            msSQL.Append(") ")
            msSQL.Append("LEFT JOIN datos_entidades_personas AS dep ON datos_entidades_entidades.id_entidad ")
            msSQL.Append("= dep.id_entidad ) ")
            msSQL.Append("LEFT JOIN datos_entidades_organismos AS organismos ON datos_entidades_entidades.id_entidad ")
            msSQL.Append("= organismos.id_entidad ")
            ' Each of the three conditions opens two more parentheses than it closes. The ") ) "
            ' appended after the last one balances the pair opened straight after WHERE.
            msSQL.Append("WHERE ( ( ( estudios_seguridad_salud_colegiados.num_orden ) = ")
            msSQL.Append(iNumeroOrden)
            msSQL.Append(" ")
            msSQL.Append(") AND ( ( estudios_seguridad_salud_colegiados.id_expediente ) = ")
            msSQL.Append(iIdExpediente)
            msSQL.Append(" ")
            msSQL.Append(") AND ( ( estudios_seguridad_salud_colegiados.id_fase_ss ) = ")
            msSQL.Append(iIdFase)
            msSQL.Append(" ")

            ' If a condition is added, its parentheses must keep this count balanced, or the
            ' statement will not parse.
            msSQL.Append(") ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(msSQL.ToString)

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            msSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the same columns for SQL Server, but arq_colegiados and datos_entidades_entidades
    ''' are inner joins. Colegiado rows with no matching colegiado or entity are dropped here, while
    ''' the OLE DB form keeps them.
    ''' </summary>
    Public Function dbCmdSelectColegiadosDeFaseESSSqlServer(ByVal iExpediente As Integer, ByVal iFase As Integer, ByVal NumeroOrden As Integer) As IDbCommand
        Dim msSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            msSQL = New StringBuilder(495)
            ' With SQL Server's default CONCAT_NULL_YIELDS_NULL setting, a null in any of nombre,
            ' apellido1 or apellido2 makes the whole concatenation null, so COALESCE falls back to
            ' organismos.nombre. 'Ana', 'Ruiz' and a null apellido2 therefore give the organism
            ' name, or null, instead of 'Ana Ruiz'.
            msSQL.Append("SELECT essc.id_colegiado , coalesce ( dep.nombre + ' ' + dep.apellido1 ")
            msSQL.Append("+ ' ' + dep.apellido2 , organismos.nombre ) AS nombre , dee.nif , ")
            msSQL.Append("essc.porcentaje ")
            msSQL.Append("FROM estudios_seguridad_salud_colegiados essc ")
            msSQL.Append("INNER JOIN arq_colegiados ac ON essc.id_colegiado ")
            msSQL.Append("= ac.id_colegiado ")
            msSQL.Append("INNER JOIN datos_entidades_entidades dee ON ac.id_entidad ")
            msSQL.Append("= dee.id_entidad ")
            msSQL.Append("LEFT OUTER JOIN datos_entidades_personas dep ON ")
            ' The person and organism joins use ac.id_entidad, which the inner join has already
            ' made equal to dee.id_entidad.
            msSQL.Append("AC.ID_ENTIDAD = dep.id_entidad ")
            msSQL.Append("LEFT OUTER JOIN datos_entidades_organismos organismos ")
            msSQL.Append("ON ac.id_entidad = organismos.id_entidad ")
            msSQL.Append(" WHERE  ")

            msSQL.Append(" essc.num_orden = ")
            ' The filter values go through QueryLiteral here, while the OLE DB form appends them
            ' as plain integers.
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(NumeroOrden))
            msSQL.Append(" ")

            msSQL.Append("AND essc.Id_Expediente = ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iExpediente))
            msSQL.Append(" ")

            msSQL.Append("AND essc.Id_Fase_SS = ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iFase))
            msSQL.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(msSQL.ToString)

            Return dbCmd
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            msSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes authors of one study row. Passing -1 as iIdAutor drops the id_autor condition. For
    ''' example, (10, 2, 1, -1) deletes every author of expediente 10, fase 2, order 1, while (10,
    ''' 2, 1, 5) deletes only author 5.
    ''' </summary>
    Public Function dbCmdDeleteEstudio_Seguridad_Salud_Autores(ByVal iIdExpediente As Integer, ByVal iIdFase As Integer, ByVal iNumeroOrden As Integer, ByVal iIdAutor As Integer) As IDbCommand
        Dim msSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            msSQL = New StringBuilder(380)
            msSQL.Append("DELETE ")
            msSQL.Append("FROM estudios_seguridad_salud_autores ")
            msSQL.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            msSQL.Append(" AND id_fase_ss = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFase))
            msSQL.Append(" AND num_orden ")
            msSQL.Append("= ")
            msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNumeroOrden))
            ' Because -1 means all authors, an author whose id is -1 cannot be deleted on its own
            ' with this command.
            If iIdAutor <> -1 Then
                msSQL.Append(" AND Id_Autor ")
                msSQL.Append("= ")
                msSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAutor))
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(msSQL.ToString)

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            msSQL = Nothing
        End Try
    End Function

#End Region

End Module
