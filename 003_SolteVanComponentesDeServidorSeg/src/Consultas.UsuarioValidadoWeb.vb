' Builds, without running them, IDbCommand objects against the "DBCentral" database for
' web-validated users: their credentials row in Validacion_Usuarios_Claves, their settings in
' Usuarios_Configuraciones and their session tokens in Validacion_Usuarios_TokensManager. Each
' function concatenates an SQL statement in a StringBuilder, turning every caller value into a
' literal through the database's QueryLiteral helpers rather than command parameters, then asks
' the database for a command with that text. The caller owns the returned command and must execute
' and dispose it. Any failure while building is written to the server log and rethrown as
' LogSavedException. The token functions share key columns: the insert writes TokenKey, IssuedOn
' and UserId, and the expiration update matches on those same three, so the issue date passed
' there must equal the one inserted.
Option Explicit On

Imports System.Text
Imports Generic.Log.Server.LogServer
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Module Consultas

#Region "UpdateFechaUltimaconexionsUsuarioValidadoWeb"


    ''-----------------------------------------------------------------------
    ''' <summary>
    ''' Función que devuelve el comando para actualizar la fecha últiima conexión del usuario validado web
    ''' </summary>
    ''' <returns>Command</returns>
    ''' <remarks>
    ''' Llamada desde: 
    ''' 	[Usuarios].[ActualizarFechaUltimaConexion]
    ''' </remarks>
    ''' <history>
    ''' 	20/07/2006	Creado (Inc-002659)
    ''' </history>
    ''' -----------------------------------------------------------------------
    Friend Function dbCmdUpdateFechaUltimaconexionsUsuarioValidadoWeb(ByVal sidUser As String) As IDbCommand
        Dim sSQL As StringBuilder
        Dim CommandSelect As IDbCommand
        Try
            'Cargo la instrucción
            sSQL = New StringBuilder()
            sSQL.Append(" Update Validacion_Usuarios_Claves ")
            ' getdate() is evaluated by the database, so the stored time follows the database
            ' server's clock, not the application server's.
            sSQL.Append(" Set Fecha_Ultima_Conexion = getdate()  ")
            ' If no row has this userid, the update affects zero rows without raising an error;
            ' only the executed row count shows it.
            sSQL.Append(" where userid = " & Database.Item("DBCentral").QueryLiteral.FromString(sidUser))
            ' Creamos el comando
            CommandSelect = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If CommandSelect IsNot Nothing Then CommandSelect.Dispose()
            CommandSelect = Nothing
            LogServer.SaveErrorInLogFile(ex)
            ' The exception is logged first and then replaced, so callers receive a
            ' LogSavedException created without the original as an argument.
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try
        ' The command is returned unexecuted; the caller runs it and must dispose it.
        Return CommandSelect
    End Function
    ''-----------------------------------------------------------------------
    ''' <summary>
    ''' Función que devuelve el comando para actualizar el idioma  predefinido  del usuario validado web
    ''' </summary>
    ''' <returns>Command</returns>
    ''' <remarks>
    ''' Llamada desde: 
    ''' 	[Usuarios].[ActualizarIdiomaPredefinido]
    ''' </remarks>
    ''' <history>
    ''' 	03/01/2007	Creado (Inc-002891)
    ''' </history>
    ''' -----------------------------------------------------------------------
    Friend Function dbCmdUpdateConfiguracionesUsuarioValidadoWeb(ByVal sidUser As String, ByVal idioma As Byte, ByVal siEnvioAdministracion As String, ByVal iNumTrabajosRecientes As Byte) As IDbCommand
        Dim sSQL As StringBuilder
        Dim CommandSelect As IDbCommand
        Try
            'Cargo la instrucción
            sSQL = New StringBuilder()
            ' The SET list always begins with the modification date, taken from the application
            ' server's Now. It is therefore never empty, and each optional column below can safely
            ' start with a comma.
            sSQL.Append(" Update  Usuarios_Configuraciones  Set ultima_modificacion_fecha =  " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            ' Zero, an empty string and zero mean "leave unchanged". With idioma 3,
            ' siEnvioAdministracion "" and iNumTrabajosRecientes 5, only the date,
            ' Id_Idioma_predefinido = 3 and numero_trabajos_acciones_pendientes = 5 are set.
            If idioma > 0 Then
                sSQL.Append(", Id_Idioma_predefinido =  " & idioma.ToString)
            End If
            ' In VB, Nothing compares equal to "", so Nothing also skips this column; this call
            ' can never set envio_administracion to an empty value.
            If siEnvioAdministracion <> "" Then
                sSQL.Append(" ,envio_administracion =  " & Database.Item("DBCentral").QueryLiteral.FromString(siEnvioAdministracion))
            End If
            If iNumTrabajosRecientes > 0 Then
                sSQL.Append(" , numero_trabajos_acciones_pendientes =  " & iNumTrabajosRecientes.ToString)
            End If
            ' Usuarios_Configuraciones is matched on its id column, whereas the last-connection
            ' update matches userid in Validacion_Usuarios_Claves.
            sSQL.Append(" where id = " & Database.Item("DBCentral").QueryLiteral.FromString(sidUser))
            ' Creamos el comando
            CommandSelect = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If CommandSelect IsNot Nothing Then CommandSelect.Dispose()
            CommandSelect = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return CommandSelect
    End Function

    ''-----------------------------------------------------------------------
    ''' <summary>
    ''' Función que devuelve el comando para actualizar el idioma acual de la sesión activa 
    ''' </summary>
    ''' <returns>Command</returns>
    ''' <remarks>
    ''' Llamada desde: 
    ''' 	[Usuarios].[Modificar_IdiomaActual]
    ''' </remarks>
    ''' <history>
    ''' 	23/02/2007	Creado (Inc-002940)
    ''' </history>
    ''' -----------------------------------------------------------------------
    Friend Function dbCmdUpdateSesionWebIdiomaActual(ByVal sTokenKey As String, ByVal idiomaActual As Byte) As IDbCommand
        Dim sSQL As StringBuilder
        Dim CommandSelect As IDbCommand
        Try
            'Cargo la instrucción
            sSQL = New StringBuilder()
            ' The Byte is turned into text before FromNumber, while the token insert passes the
            ' Byte directly.
            sSQL.Append(" Update Validacion_Usuarios_TokensManager Set id_idioma_actual =  " & Database.Item("DBCentral").QueryLiteral.FromNumber(idiomaActual.ToString) & "  ")
            ' Keyed on TokenKey alone, so only this session's current language changes, and other
            ' tokens of the same user keep theirs.
            sSQL.Append(" where TokenKey = " & Database.Item("DBCentral").QueryLiteral.FromString(sTokenKey))
            ' Creamos el comando
            CommandSelect = Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If CommandSelect IsNot Nothing Then CommandSelect.Dispose()
            CommandSelect = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return CommandSelect
    End Function

#End Region
#Region "SelectDatosUsuarioValidadoWeb"

    ''-----------------------------------------------------------------------
    ''' <summary>
    ''' Función que devuelve el command para seleccionar los datos del usuario validado web.
    ''' </summary>
    ''' <returns>Command</returns>
    ''' <remarks>
    ''' Llamada desde: 
    ''' 	ObtenerDatosUsuarioValidadoWeb()
    ''' </remarks>
    ''' <history>
    ''' 	20/07/2006	Creado (Inc-002659)
    ''' </history>
    ''' -----------------------------------------------------------------------
    Friend Function dbCmdSelectDatosUsuarioValidadoWeb(ByVal sUserId As String) As IDbCommand
        Dim sSQL As StringBuilder
        Dim CommandSelect As IDbCommand
        Try
            'Cargo la instrucción
            sSQL = New StringBuilder()
            ' Columns from both joined tables, with IdEntidad renamed Id_Entidad. Every
            ' unqualified name must exist in only one of the two tables, or the query fails as
            ' ambiguous.
            sSQL.Append(" Select Validacion_Usuarios.Id,Validacion_Usuarios.Usuario,Validacion_Usuarios_Claves.Id_Colegiado, IdEntidad As Id_Entidad,Validacion_Usuarios_Claves.Es_Usuario_Delegado, Es_Sociedad, Validacion_Usuarios_Claves.Mail, Fecha_Creacion,Fecha_ultima_conexion, ClientId,ClientSecret ")
            ' Because this is an inner join, a user without a Validacion_Usuarios_Claves row
            ' returns no rows at all.
            sSQL.Append(" FROM Validacion_Usuarios_Claves inner join Validacion_Usuarios On Validacion_Usuarios_Claves.userid=Validacion_Usuarios.id ")
            ' "WHERE" has no leading space and relies on the trailing space of the previous
            ' segment.
            sSQL.Append("WHERE Validacion_Usuarios.id =  " & Database.Item("DBCentral").QueryLiteral.FromString(sUserId))
            ' Creamos el comando
            CommandSelect = Database.Item("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If CommandSelect IsNot Nothing Then CommandSelect.Dispose()
            CommandSelect = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return CommandSelect
    End Function

#End Region
#Region "DeleteTokenClienteUsuarioWeb"
    ''-----------------------------------------------------------------------
    ''' <summary>
    '''Elimina el token de usuario validado web recibido por parámetro.
    ''' </summary>
    ''' <returns>Command</returns>
    Friend Function dbCmdDeleteTokenClienteUsuarioWeb(ByVal sUserId As String) As IDbCommand
        Dim sSQL As StringBuilder
        Dim CommandDelete As IDbCommand
        Try
            'Cargo la instrucción
            sSQL = New StringBuilder()
            sSQL.Append(" DELETE  ")
            sSQL.Append(" FROM [Validacion_Usuarios_TokensManager] ")
            ' Removes every token row of the user, not a single one, so all of that user's
            ' sessions are dropped at once.
            sSQL.Append(" WHERE [UserId] =  " & Database.Item("DBCentral").QueryLiteral.FromString(sUserId))
            ' Creamos el comando
            CommandDelete = Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If CommandDelete IsNot Nothing Then CommandDelete.Dispose()
            CommandDelete = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return CommandDelete

    End Function

#End Region
#Region "InsertTokenClienteUsuarioWeb"

    ''-----------------------------------------------------------------------
    ''' <summary>
    ''' Obtiene el comando para insertar  un token de acceso para un usuaio validado web  
    ''' </summary>
    ''' <param name="sUserId">id devuelto por el directorio activo, windows live etc..</param>
    ''' <param name="sToken">token encriptado que determina la sesión activa</param>
    ''' <param name="dtIssueOn">fecha de creación del token actighav</param>
    Friend Function dbCmdInsertTokenClienteUsuarioWeb(ByVal sUserId As String, ByVal sToken As String, ByVal dtIssueOn As DateTime, _
                                                      ByVal dtExpiresOn As DateTime, ByVal dtCreatedOn As DateTime, ByVal idIdiomaActual As Byte) As IDbCommand
        Dim sSQL As StringBuilder
        Dim CommandInsert As IDbCommand
        Try
            'Cargo la instrucción
            sSQL = New StringBuilder()
            sSQL.Append(" INSERT into   [Validacion_Usuarios_TokensManager] ")
            ' The column order here must match the VALUES order below. sUserId, the first
            ' parameter, is the fifth value, and dtIssueOn goes to IssuedOn.
            sSQL.Append("  (TokenKey, IssuedOn, ExpiresON, CreatedOn, UserId, id_idioma_actual)   ")
            sSQL.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromString(sToken) & " ")
            ' IssuedOn and ExpiresON; UpdatedExpirationOn is not listed, so the insert never sets
            ' it.
            sSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtIssueOn) & " , " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtExpiresOn) & " ")
            sSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtCreatedOn) & "," & Database.Item("DBCentral").QueryLiteral.FromString(sUserId) & "  ")
            sSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(idIdiomaActual) & ")")

            ' Creamos el comando
            CommandInsert = Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If CommandInsert IsNot Nothing Then CommandInsert.Dispose()
            CommandInsert = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return CommandInsert

    End Function

#End Region
#Region "UpdateFechaExpiracionTokenCliente"
    ''-----------------------------------------------------------------------
    ''' <summary>
    ''' Obtiene el comando para actualizar la fecha de expiración  del token actualemte  activo
    ''' </summary>
    ''' <param name="sUserId">id devuelto por el directorio activo, windows live etc..</param>
    ''' <param name="sToken">token encriptado que determina la sesión activa</param>
    ''' <returns>Command</returns>
    Friend Function dbCmdUpdateFechaExpiracionTokenCliente(ByVal sUserId As String, ByVal sToken As String, ByVal dtCreatedOn As DateTime, _
                                                           ByVal dtNewExpiresOn As DateTime, ByVal dtNewUpdatedExpirationOn As DateTime) As IDbCommand
        Dim sSQL As StringBuilder
        Dim CommandUpdate As IDbCommand
        Try
            'Cargo la instrucción
            sSQL = New StringBuilder()
            sSQL.Append(" update  [Validacion_Usuarios_TokensManager] ")
            ' Both dates are replaced together; the new expiration and the time of this renewal
            ' come from the caller.
            sSQL.Append("  Set ExpiresON = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtNewExpiresOn) & " ")
            sSQL.Append("  , UpdatedExpirationOn = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtNewUpdatedExpirationOn) & " ")
            sSQL.Append(" WHERE  UserId = " & Database.Item("DBCentral").QueryLiteral.FromString(sUserId) & " ")
            sSQL.Append(" And TokenKey= " & Database.Item("DBCentral").QueryLiteral.FromString(sToken) & " ")
            ' dtCreatedOn is compared with IssuedOn, not with CreatedOn, so it must equal the
            ' dtIssueOn given at insert or no row is updated.
            sSQL.Append(" And IssuedOn = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtCreatedOn) & " ")
            ' Creamos el comando
            CommandUpdate = Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If CommandUpdate IsNot Nothing Then CommandUpdate.Dispose()
            CommandUpdate = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return CommandUpdate

    End Function

#End Region
#Region "SelectTokenClienteUsuarioWeb"
    Friend Function dbCmdSelectTokenClienteUsuarioWeb(ByVal sUserId As String, ByVal sToken As String) As IDbCommand
        Dim sSQL As StringBuilder
        Dim CommandSelect As IDbCommand
        Try
            'Cargo la instrucción
            sSQL = New StringBuilder()
            ' Returns every column of the token rows, so callers read the columns by the names the
            ' insert uses.
            sSQL.Append(" Select * ")
            sSQL.Append(" FROM [Validacion_Usuarios_TokensManager] ")
            sSQL.Append("WHERE [Userid] =  " & Database.Item("DBCentral").QueryLiteral.FromString(sUserId))
            ' With an empty or Nothing sToken the filter is omitted and all of the user's tokens
            ' come back; with a token, at most that token's rows.
            If sToken <> "" Then
                sSQL.Append(" And [Tokenkey] =  " & Database.Item("DBCentral").QueryLiteral.FromString(sToken))
            End If

            ' Creamos el comando
            CommandSelect = Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If CommandSelect IsNot Nothing Then CommandSelect.Dispose()
            CommandSelect = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return CommandSelect

    End Function

#End Region
#Region "dbCmdInsertUsuarioWebCE"
    ''-----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Obtiene el commando para insertar un usuario Web
    ''' </summary>
    ''' <returns>Command</returns>
    ''' <history>
    ''' 	24/09/2007	Creado (Inc-002458)
    '''     22/07/2009  sClientId y sclientSecret como parámetro y el password
    ''' </history>
    ''' ----------------------------------------------------------------------
    Public Function dbCmdInsertUsuarioWebCe(ByVal iIdColegiado As Integer, ByVal sClave1 As String, ByVal sClave2 As String, ByVal iEsUsuarioDelegado As Byte, _
                                            ByVal sMail As String, ByVal sUsuario As String) As IDbCommand
        Dim sSql As StringBuilder
        Dim cmmInsert As IDbCommand
        Try
            'Cargo la instrucción
            sSql = New StringBuilder(3)
            sSql.Append("INSERT INTO Validacion_Usuarios_Claves ")
            ' Eleven columns, and the VALUES below must supply eleven in the same order.
            sSql.Append(" (ClientID, ClientSecret, Fecha_Creacion, UserID, Id_Colegiado, Es_Usuario_Delegado, Mail, Fecha_Ultima_Conexion, Es_Sociedad, Permitir_Presentar_Trabajos, Es_Usuario_Externo ) ")
            sSql.Append("  VALUES (" & Database.Item("DBCentral").QueryLiteral.FromString(sClave1) & ", " & Database.Item("DBCentral").QueryLiteral.FromString(sClave2) & "  ")
            ' The colegiado id, as text, fills both UserID and Id_Colegiado. With iIdColegiado
            ' 1234, both columns receive the string literal for "1234".
            sSql.Append(", getdate () , " & Database.Item("DBCentral").QueryLiteral.FromString(CType(iIdColegiado, String)) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(CType(iIdColegiado, String)))
            sSql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iEsUsuarioDelegado) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sMail) & " ")
            ' Fecha_Ultima_Conexion starts null until the last-connection update stamps it,
            ' Es_Sociedad is 0 and Permitir_Presentar_Trabajos is 1. Es_Usuario_Externo is 1 for
            ' any nonzero iEsUsuarioDelegado, so 2 also yields 1.
            sSql.Append(", null , 0,1, " & IIf(iEsUsuarioDelegado <> 0, 1, 0) & ")")

            ' Creamos el comando
            cmmInsert = Database.Item("DBCentral").NewCommand(sSql.ToString)
        Catch ex As Exception
            If cmmInsert IsNot Nothing Then cmmInsert.Dispose()
            cmmInsert = Nothing
            LogServer.SaveErrorInLogFile(ex)
            ' Unlike the other builders, this one passes a message to the exception, so callers
            ' can tell that the user-insert SQL failed.
            Throw New LogSavedException("Error al crear la SQL que inserta un usuario.")
        Finally
            sSql = Nothing
        End Try

        Return cmmInsert

    End Function

#End Region

End Module
