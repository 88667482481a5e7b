' Serves security data from the central database: functionalities, roles, languages, per-user
' permissions, credential checks against the directory and the database, and web users' tokens,
' session and configuration rows. Each public method builds its command through Consultas, runs it
' on Database("DBCentral") and returns a DataSet, table, scalar or flag. The administration
' methods log unexpected errors with their arguments and rethrow them wrapped in
' LogSavedException. An incoming LogSavedException is rethrown unchanged, so it is not logged
' twice. Several web-user methods instead log the error and return an empty or default result.
' Permission edits go through CargarArrayDeCommands, which turns a changed DataSet into one
' command array that is executed as a single transaction.
Imports System.Data.SqlClient
Imports Generic
Imports Generic.Log
Imports Generic.Databases
Imports Generic.Security
Imports System.DirectoryServices 

''' <summary>
''' Inheriting MarshalByRefObject lets instances be used by reference across application-domain or
''' remoting boundaries. The class keeps no instance state beyond the two domain constants.
''' </summary>
Public Class AdminSeguridad
    Inherits MarshalByRefObject

    'Identificamos el dominio para el que se ha desarrollado la aplicación
    ' Dominio antiguo y el nuevo
    Private Const DOMINIO As String = "intranet.example" 
    ''' <summary>
    ''' ValidaUsuarioYContrasena tries this second domain only after the first one rejects the
    ''' credentials.
    ''' </summary>
    Private Const DOMINIOII As String = "colegio.example"


    ''' <summary>
    ''' Adds a functionality together with its name in one language. Both insert commands are handed
    ''' to ExecuteTransaction as one batch.
    ''' </summary>
    Public Sub AnadirFuncionalidad(ByVal sNombre As String, ByVal iId_Idioma As Integer, ByVal sDescripcion As String, ByVal sUsuario As String)
        Dim dbCmdInsertFuncionalidad As IDbCommand = Nothing
        Dim dbCmdInsertFuncionalidadIdioma As IDbCommand = Nothing
        Dim dbCmds(1) As IDbCommand
        Dim iId As Integer
        Dim iFuncionalidad As Long

        Try
            iId = Database("DBCentral").Sequences.GetNextSequence(4)
            ' Each functionality gets a power of two as its key; for example, a sequence value of
            ' 5 gives 32. The power is computed as a Double and converted to Long, so a sequence
            ' value of 63 or more overflows and lands in the generic catch.
            iFuncionalidad = 2 ^ iId

            dbCmdInsertFuncionalidad = Consultas.dbCmdInsertFuncionalidad(iId, sDescripcion, iFuncionalidad, sUsuario)
            dbCmdInsertFuncionalidadIdioma = Consultas.dbCmdInsertFuncionalidadIdioma(iId, iId_Idioma, sNombre, sUsuario)

            dbCmds(0) = dbCmdInsertFuncionalidad
            dbCmds(1) = dbCmdInsertFuncionalidadIdioma
            Database("DBCentral").ExecuteTransaction(dbCmds)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, sNombre, iId_Idioma, sDescripcion, sUsuario)
            Throw New LogSavedException("Error al añadir funcionalidad")
        Finally
            ' The commands are disposed one by one, because the array only references them.
            If dbCmdInsertFuncionalidad IsNot Nothing Then
                dbCmdInsertFuncionalidad.Dispose()
                dbCmdInsertFuncionalidad = Nothing
            End If

            If dbCmdInsertFuncionalidadIdioma IsNot Nothing Then
                dbCmdInsertFuncionalidadIdioma.Dispose()
                dbCmdInsertFuncionalidadIdioma = Nothing
            End If

            dbCmds = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Loads the full language list under the table name Idiomas. The command is disposed in
    ''' Finally whether or not the load succeeds.
    ''' </summary>
    Public Function GetIdiomas() As DataSet
        Dim dbCmd As IDbCommand
        Dim dSet As DataSet


        Try
            dbCmd = Consultas.dbCmdSelectIdiomas
            dSet = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Idiomas")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            If Not dSet Is Nothing Then
                dSet.Dispose()
                dSet = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException("Error al recuperar los idiomas")
        Finally
            dbCmd.Dispose()
            dbCmd = Nothing
        End Try

        Return dSet
    End Function

    ''' <summary>
    ''' Loads the functionalities with their names in the given language, under the table name
    ''' Funcionalidades.
    ''' </summary>
    Public Function GetFuncionalidades(ByVal iId_Idioma As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim dSet As DataSet
        Try
            dbCmd = Consultas.dbCmdSelectFuncionalidades(iId_Idioma)

            dSet = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Funcionalidades")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            If Not dSet Is Nothing Then
                dSet.Dispose()
                dSet = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex, iId_Idioma)
            Throw New LogSavedException("Error al recuperar las funcionalidades.")
        Finally
            dbCmd.Dispose()
            dbCmd = Nothing
        End Try

        Return dSet
    End Function

    Public Function ExisteUsuario(ByVal sUsuario As String) As Boolean
        Dim dbCmd As IDbCommand
        Dim iCount As Integer
        Dim bExiste As Boolean
        Try
            dbCmd = Consultas.dbCmdSelectUsuario(sUsuario)
            iCount = Database("DBCentral").GetScalarFromQuery(dbCmd)
            ' The scalar count is held as an Integer, and any nonzero value converts to True; for
            ' example, a count of 2 still means the user exists.
            If iCount Then bExiste = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, sUsuario)
            Throw New LogSavedException("Error al verificar la existencia de un usuario.")
        Finally
            dbCmd.Dispose()
            dbCmd = Nothing
        End Try

        Return bExiste
    End Function

    ''' <summary>
    ''' Returns the query's scalar as a Long, the same type used for the power-of-two functionality
    ''' keys.
    ''' </summary>
    Public Function GetPermisosDeUsuario(ByVal sUsuario As String) As Long
        Dim dbCmd As IDbCommand
        Dim lPermisos As Long

        Try
            dbCmd = Consultas.dbCmdSelectPermisosDeUsuario(sUsuario)
            lPermisos = Database("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, sUsuario)
            Throw New LogSavedException("Error al cargar los permisos de un usuario.")
        Finally
            dbCmd.Dispose()
            dbCmd = Nothing
        End Try

        Return lPermisos
    End Function

    ''' <summary>
    ''' Fills UsuariosConFuncionalidad for a functionality key within a delegation and returns only
    ''' the first table of the filled DataSet.
    ''' </summary>
    Public Function GetUsuariosConPermisos(ByVal iFuncionalidad As Long, ByVal iIdDelegacion As Integer) As DataTable
        Dim dSet As DataSet
        Dim dbCmd As IDbCommand
        Try
            dSet = New DataSet
            dbCmd = Consultas.dbCmdSelectUsuariosConFuncionalidad(iFuncionalidad, iIdDelegacion)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "UsuariosConFuncionalidad")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException("Error al cargar los permisos de un usuario.")
        Finally
            dbCmd = Nothing
        End Try

        Return dSet.Tables(0)
    End Function

    ''' <summary>
    ''' Works like GetUsuariosConPermisos but uses the query for active users and takes no
    ''' delegation argument.
    ''' </summary>
    Public Function GetUsuariosActivosConPermisos(ByVal iFuncionalidad As Long) As DataTable
        Dim dSet As DataSet
        Dim dbCmd As IDbCommand
        Try
            dSet = New DataSet
            dbCmd = Consultas.dbCmdSelectUsuariosActivosConFuncionalidad(iFuncionalidad)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "UsuariosConFuncionalidad")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException("Error al cargar los permisos de un usuario.")
        Finally
            dbCmd = Nothing
        End Try

        Return dSet.Tables(0)
    End Function

    Public Function GetUsuariosConPermisos(ByVal iFuncionalidad As Integer) As DataTable
        Try
            ' This Integer overload widens the key to Long and passes -1 as the delegation
            ' argument.
            Return GetUsuariosConPermisos(CLng(iFuncionalidad), -1)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException("Error al cargar los permisos de un usuario.")
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Loads a user's named permissions in one language into the table Permisos, the same table
    ''' name CargarArrayDeCommands reads from dSetPermisosActualizar.
    ''' </summary>
    Public Function GetNombreDePermisosDeUsuario(ByVal sUsuario As String, ByVal iId_Idioma As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim dSet As DataSet
        Try
            dbCmd = Consultas.dbCmdSelectNombreDePermisosDeUsuario(sUsuario, iId_Idioma)

            dSet = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Permisos")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, sUsuario, iId_Idioma)
            Throw New LogSavedException("Error al recuperar los permisos de un usuario.")
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try

        Return dSet
    End Function

    ''' <summary>
    ''' iNumeroCambios sizes the command array and must equal the number of commands
    ''' CargarArrayDeCommands produces: one if a deletion table is passed, plus one for each added
    ''' or modified Permisos row. A larger value leaves empty trailing slots, and a smaller one
    ''' makes filling the array fail.
    ''' </summary>
    Public Sub ActualizarPermisos(ByVal sUsuario As String, ByVal dSetPermisosActualizar As DataSet, ByVal dTablePermisosBorrar As DataTable, _
                                  ByVal iNumeroCambios As Integer, ByVal sUsuarioModificacion As String)
        Try

            Dim dbCmds(iNumeroCambios - 1) As IDbCommand
            CargarArrayDeCommands(dbCmds, sUsuario, dSetPermisosActualizar, dTablePermisosBorrar, sUsuarioModificacion)

            Database("DBCentral").ExecuteTransaction(dbCmds)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' A unique-key violation, such as inserting a permission the user already has, is
            ' logged with the request details and reported with a specific message. Any other
            ' failure is rethrown as a LogSavedException with no message.
            If Database("DBCentral").CheckErrorNumber(ex, DBProvider.ErrorTypes.UniqueKeyViolated) = True Then
                Log.Server.LogServer.SaveErrorInLogFile(ex, sUsuario, iNumeroCambios, sUsuarioModificacion)
                Throw New LogSavedException("Se esta intentando añadir un permiso que ya existe.")
            Else
                Throw New LogSavedException()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Loads the roles with their names in the given language under the table name Roles.
    ''' </summary>
    Public Function GetRoles(ByVal iId_Idioma As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim dSet As DataSet

        Try
            dbCmd = Consultas.dbCmdSelectRoles(iId_Idioma)
            dSet = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Roles")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iId_Idioma)
            Throw New LogSavedException("Error al recuperar los roles.")
        Finally
            dbCmd.Dispose()
            dbCmd = Nothing
        End Try

        Return dSet
    End Function

    ''' <summary>
    ''' Loads the functionalities linked to one role, named in the given language.
    ''' </summary>
    Public Function GetFuncionalidadesDeRol(ByVal iId_Rol As Integer, ByVal iId_Idioma As Integer) As DataSet
        Dim dSet As DataSet
        Dim dbCmd As IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectFuncionalidadesRoles(iId_Rol, iId_Idioma)
            dSet = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Funcionalidades")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iId_Rol, iId_Idioma)
            Throw New LogSavedException("Error al cargar las funcionalidades asociadas a un rol.")
        Finally
            dbCmd.Dispose()
            dbCmd = Nothing
        End Try

        Return dSet
    End Function

    ''' <summary>
    ''' Returns True when the query finds at least one row for this user and power-of-two key, and
    ''' False when it finds none.
    ''' </summary>
    Public Function bCompruebaFuncionalidadUsuario(ByVal sUsuario As String, ByVal iClavePotenciaDos As Integer) As Boolean
        Dim dSet As DataSet
        Dim dbCmd As IDbCommand
        Dim bPermiso As Boolean
        Try
            dbCmd = Consultas.dbCmdSelectUsuarioFuncionalidad(sUsuario, iClavePotenciaDos)
            dSet = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "UsuarioRol")

            If dSet.Tables("UsuarioRol").Rows.Count > 0 Then bPermiso = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmd.Dispose()
            dbCmd = Nothing
        End Try

        Return bPermiso
    End Function

    ''' <summary>
    ''' Checks credentials in two stages. Unless TORNERA is set, the plain password is bound against
    ''' each directory domain in turn. Then the stored hash for the user is read and compared with
    ''' sHashContrasena. The database stage can only raise the result to True, so a successful
    ''' directory bind is never reset by it.
    ''' </summary>
    Public Function ValidaUsuarioYContrasena(ByVal sUsuario As String, ByVal sHashContrasena As String, ByVal sContrasena As String) As Boolean
        Dim sHashContrasenaUsuario As String
        Dim dbCmd As IDbCommand
        Dim ioError As Byte
        Dim bResultadoValidacion As Boolean
        Try
            '' Si la variable de constantes de tornera esta activada
            '' obviamos el control dentro de la logica del servidor.
            'Activamos estas comprobaciones si estamos fuera del entorno estudio porque requiere el acceso al AD y a sus bases de datos.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                bResultadoValidacion = ValidateActiveDirectoryLogin(DOMINIO, sUsuario, sContrasena)
                If bResultadoValidacion = False Then
                    'Para el segundo dominio
                    bResultadoValidacion = ValidateActiveDirectoryLogin(DOMINIOII, sUsuario, sContrasena)
                End If
            End If

            'Después de la validacion del usuario en el AD, comprobamos el password en la base de datos.
            'Si estamos en el entorno de TorneRa no hay que obviar este paso.
            If ComponentesDeServidor.Constantes.TORNERA Or ioError = 0 Then
                dbCmd = Consultas.dbCmdSelectUsuarioAValidar(sUsuario)
                sHashContrasenaUsuario = Database("DBCentral").GetScalarFromQuery(dbCmd)
                If sHashContrasenaUsuario IsNot Nothing Then
                    ' The stored value is trimmed before comparing, so trailing spaces do not
                    ' prevent a match. A user with no stored value gives Nothing and leaves the
                    ' result unchanged.
                    sHashContrasenaUsuario = sHashContrasenaUsuario.Trim
                    If sHashContrasenaUsuario = sHashContrasena Then bResultadoValidacion = True
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, sUsuario)
            Throw New LogSavedException
        End Try

        Return bResultadoValidacion
    End Function
    ''' <summary>
    ''' Passing an empty password makes ValidateActiveDirectoryLogin return False at once for both
    ''' domains. As a result, the outcome rests only on the stored hash comparison.
    ''' </summary>
    Public Function ValidaUsuarioYContrasena(ByVal sUsuario As String, ByVal sHashContrasena As String) As Boolean
        Try
            Return ValidaUsuarioYContrasena(sUsuario, sHashContrasena, "")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, sUsuario)
            Throw New LogSavedException
        End Try
    End Function

    '''''''''''''''''''''''
    ' Funciones privadas
    '''''''''''''''''''''''

    'Rellena el array de dbCommands que servirán para actualizar o borrar
    Private Sub CargarArrayDeCommands(ByRef dbCmds() As IDbCommand, ByVal sUsuario As String, ByVal dSetPermisosActualizar As DataSet, _
                                      ByVal dTablePermisosBorrar As DataTable, ByVal sUsuarioModificacion As String)
        ' j is the next free slot in dbCmds. It advances after each command, so the deletion
        ' command (if any) lands in slot 0 and the inserts and updates follow in row order.
        Dim i As Integer
        Dim j As Integer
        Dim iFuncionalidadViejo As Integer
        Dim iFuncionalidadNuevo As Integer
        Dim sComentario As String
        Dim dRow As DataRow
        Dim sIdentificadores As String

        Try
            ' All deletions become a single command. The ids are read from the Original version,
            ' which is still readable for rows marked deleted. The table must hold at least one
            ' row: with none, sIdentificadores is still Nothing and the Trim call fails.
            If dTablePermisosBorrar IsNot Nothing Then
                For i = 0 To dTablePermisosBorrar.Rows.Count - 1
                    iFuncionalidadViejo = dTablePermisosBorrar.Rows(i).Item(0, DataRowVersion.Original)
                    sIdentificadores = sIdentificadores & iFuncionalidadViejo.ToString & ", "
                Next i

                ' For example, ids 3 and 7 build "3, 7, ", Trim turns it into "3, 7,", and
                ' dropping the last character leaves "3, 7".
                sIdentificadores = sIdentificadores.Trim
                'Le quitamos la última coma
                sIdentificadores = sIdentificadores.Substring(0, sIdentificadores.Length - 1)

                dbCmds(j) = Consultas.dbCmdDeletePermisos(sUsuario, sIdentificadores)

                j = j + 1
            End If

            If dSetPermisosActualizar IsNot Nothing Then

                ' Only Added and Modified rows produce commands. Unchanged and Deleted rows are
                ' skipped here, so deletions have to arrive through dTablePermisosBorrar.
                For i = 0 To dSetPermisosActualizar.Tables("Permisos").Rows.Count - 1
                    Select Case dSetPermisosActualizar.Tables("Permisos").Rows(i).RowState
                        Case DataRowState.Added
                            iFuncionalidadNuevo = dSetPermisosActualizar.Tables("Permisos").Rows(i).Item(0)
                            ' Column 1 holds the comment, and a DBNull comment is sent as an empty
                            ' string.
                            If dSetPermisosActualizar.Tables("Permisos").Rows(i).Item(1) Is DBNull.Value Then
                                sComentario = ""
                            Else
                                sComentario = dSetPermisosActualizar.Tables("Permisos").Rows(i).Item(1)
                            End If
                            dbCmds(j) = Consultas.dbCmdInsertPermisos(sUsuario, iFuncionalidadNuevo, sComentario, sUsuarioModificacion)
                            j = j + 1

                        Case DataRowState.Modified
                            ' Column 0's value as loaded and its current value are both passed, so
                            ' the update can change which functionality the existing permission
                            ' refers to.
                            iFuncionalidadViejo = dSetPermisosActualizar.Tables("Permisos").Rows(i).Item(0, DataRowVersion.Original)
                            iFuncionalidadNuevo = dSetPermisosActualizar.Tables("Permisos").Rows(i).Item(0, DataRowVersion.Current)
                            If dSetPermisosActualizar.Tables("Permisos").Rows(i).Item(1) Is DBNull.Value Then
                                sComentario = ""
                            Else
                                sComentario = dSetPermisosActualizar.Tables("Permisos").Rows(i).Item(1)
                            End If
                            dbCmds(j) = Consultas.dbCmdUpdatePermisos(sUsuario, iFuncionalidadViejo, iFuncionalidadNuevo, sComentario, sUsuarioModificacion)
                            j = j + 1

                    End Select
                Next i
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, sUsuario, sUsuarioModificacion)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Returns True whenever the scalar returned for the entity id is not Nothing.
    ''' </summary>
    Public Function ExisteIdEntidadEnUsuarios(ByVal iIdEntidad As Integer) As Boolean
        Dim bExiste As Boolean
        Dim dbCmd As IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectUsuarioFromIdEntidad(iIdEntidad)
            If Database("DBCentral").GetScalarFromQuery(dbCmd) IsNot Nothing Then
                bExiste = True
            End If
            Return bExiste

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException
        End Try

    End Function

    Public Function EsPropietario(ByVal iIdEntidad As Integer) As Boolean
        Dim bEsPropietario As Boolean
        Dim dbCmd As IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectEsPropietario(iIdEntidad)
            ' The scalar is converted to Boolean, so a nonzero or True value marks the entity as
            ' an owner.
            bEsPropietario = Database("DBCentral").GetScalarFromQuery(dbCmd)
            Return bEsPropietario
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Validates by binding to the domain's LDAP root with the given credentials and running a
    ''' one-level search; a found entry means the bind worked. Any failure, including rejected
    ''' credentials, is logged and returns False instead of throwing. In Visual Basic a Nothing
    ''' password also equals "", so it returns False early as well.
    ''' </summary>
    Public Function ValidateActiveDirectoryLogin(ByVal Domain As String, ByVal Username As String, ByVal Password As String) As Boolean
        Dim Success As Boolean = False
        'Sin contraseña el directorio admite un enlace anónimo, que no valida al usuario
        If Password = "" Then Return False
        Dim Entry As New DirectoryEntry("LDAP://" & Domain, Username, Password)
        Dim Search As New DirectorySearcher(Entry)
        ' OneLevel limits the search to the root's direct children, which is enough to exercise
        ' the bind without walking the whole tree.
        Search.SearchScope = System.DirectoryServices.SearchScope.OneLevel
        Try
            Dim Results As SearchResult = Search.FindOne
            Success = Not (Results Is Nothing)
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Success = False
        End Try
        Return Success
    End Function

    Public Function ExisteUsuarioWeb(ByVal sUsuario As String, ByVal sPassWord As String) As Integer
        Dim iNumUsers As Integer = 0
        Try
            ' The password is hashed with CalcularHash before the query, so the query receives the
            ' hash and not the plain text. The count is returned; errors are logged and yield 0.
            Dim dbCmd As IDbCommand = Consultas.dbCmdUsuarioWeb(sUsuario, Generic.ServiceComponents.Utilities.CalcularHash(sPassWord))
            iNumUsers = Database("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
        End Try

        Return iNumUsers
    End Function

    Public Function ExisteUsuarioWebPeritos(ByVal sUsuario As String, ByVal sPassWordCodificado As String) As Integer
        Dim iNumUsers As Integer = 0
        Try
            Dim dbCmd As IDbCommand = Consultas.dbCmdUsuarioWebPasswordMd5(sUsuario)
            Dim sPassWordMD5 As String = Database("DBCentral").GetScalarFromQuery(dbCmd)
            ' A stored value of Nothing or empty leaves the result at 0. Otherwise the fixed
            ' prefix is prepended to the stored value, the whole is hashed and compared with the
            ' caller's encoded password, and a match gives 1.
            If sPassWordMD5 <> "" Then
                If sPassWordCodificado = Generic.ServiceComponents.Utilities.CalcularHash("apf" & sPassWordMD5) Then iNumUsers = 1
            End If
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
        End Try
        Return iNumUsers
    End Function

    ''' <summary>
    ''' Loads the user's data and enriches only the first row. A missing mail gets a placeholder
    ''' built from id_colegiado, and a new servicios_suscritos column collects the subscribed
    ''' service ids obtained from Arquitecto.
    ''' </summary>
    Public Function ObtenerDatosUsuarioWebPeritos(ByVal sUsuario As String) As DataSet
        Dim dSet As DataSet
        Dim dSetDataOK As New DataSet
        Dim arquitecto As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        arquitecto = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Try
            Dim dbCmd As IDbCommand = Consultas.dbCmdSelectDatosUsuarioValidadoWebPeritos(sUsuario)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDataOK, "DatosUsuario")

            If dSetDataOK.Tables("DatosUsuario").Rows.Count > 0 Then
                If dSetDataOK.Tables("DatosUsuario").Rows.Item(0).Item("mail") Is DBNull.Value Then
                    ' The column may be read-only as loaded, so it is made writable before the
                    ' placeholder is written.
                    dSetDataOK.Tables("DatosUsuario").Columns.Item("mail").ReadOnly = False
                    dSetDataOK.Tables("DatosUsuario").Rows.Item(0).Item("mail") = dSetDataOK.Tables("DatosUsuario").Rows.Item(0).Item("id_colegiado").ToString & "@sincorreo.com"
                End If

                ' Columns.Add with only a name creates a String column, which the appends below
                ' build on.
                dSetDataOK.Tables("DatosUsuario").Columns.Add("servicios_suscritos")
                dSet = arquitecto.dSetDameServiciosSubscritos(dSetDataOK.Tables("DatosUsuario").Rows.Item(0).Item("id_colegiado"))
                ' For example, service ids 4 and 9 give "|4|9|", and no subscriptions give "||".
                dSetDataOK.Tables("DatosUsuario").Rows.Item(0).Item("servicios_suscritos") = "|"
                Dim dRow As DataRow
                If dSet.Tables.Item(0).Rows.Count > 0 Then
                    For Each dRow In dSet.Tables.Item(0).Rows
                        dSetDataOK.Tables("DatosUsuario").Rows.Item(0).Item("servicios_suscritos") &= dRow.Item("id_servicio") & "|"
                    Next
                Else
                    dSetDataOK.Tables("DatosUsuario").Rows.Item(0).Item("servicios_suscritos") &= "|"
                End If
            End If
            Return dSetDataOK
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
        Finally
            arquitecto = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows matching the client id and secret pair. On error the exception is logged
    ''' and an empty DataSet with no tables is returned.
    ''' </summary>
    Public Function ValidacionClavesClienteUsuarioWeb(ByVal sClaveClienteId As String, ByVal sClaveSecretId As String) As DataSet
        Dim bClaveOK As Boolean = False
        Dim dSetClavesOK As New DataSet

        Try
            Dim dbCmd As IDbCommand = Consultas.dbCmdSelectDatosDeClavesClienteWeb(sClaveClienteId, sClaveSecretId)
            Dim dSet As New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "ClavesUsuario")
            dSetClavesOK = dSet
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            bClaveOK = False
        End Try

        Return dSetClavesOK
    End Function
    ''' <summary>
    ''' Returns the scalar count for the user and client key; failures are logged and yield 0.
    ''' </summary>
    Public Function ExisteRegistroUsuarioClienteWeb(ByVal sUserId As String, ByVal sClaveClienteId As String) As Integer
        Dim iNumUsers As Integer = 0
        Try
            Dim dbCmd As IDbCommand = Consultas.dbCmdSelectDatosDeUsuarioYClaveClienteWeb(sUserId, sClaveClienteId)
            iNumUsers = Database("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
        End Try
        Return iNumUsers
    End Function

    ''' <summary>
    ''' Saves the language and administration-sending settings, reloads the configuration row and
    ''' adds a message table describing the change. Language 1 selects the Castellano wording for
    ''' the second phrase and any other value the Galego one. The same test decides which language
    ''' name the message reports.
    ''' </summary>
    Public Function ActualizarConfiguracionesUsuarioWebCe(ByVal sid As String, ByVal idioma As Byte, ByVal siEnvioAdministracion As String, ByVal iNumTrabajosRecientes As Byte) As DataSet
        Dim dsetDatosUsuarioConfig As New DataSet
        Dim iResultadoSp As Byte
        Dim dbCmd As IDbCommand
        Dim dTable As New DataTable
        Try
            dTable = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            iResultadoSp = Database("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateConfiguracionesUsuarioValidadoWeb(sid, idioma, siEnvioAdministracion, iNumTrabajosRecientes))
            dbCmd = Consultas.dbCmdSelectDatosUsuarioConfiguraciones(sid)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsetDatosUsuarioConfig, "DatosConfiguracionesUsuario")
            If idioma = 1 Then
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTable, SolteVan.ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Informacion,
                                                               "" & _
                                                               "Idioma configurado para próxima sesión: " & IIf(idioma = 1, "Castellano", "Galego") & _
                                                               "<br></br>" & _
                                                               "Autorización envío administración: " & IIf(siEnvioAdministracion = 1, "Activada para nuevos trabajos", "Desactivada"))
            Else
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTable, SolteVan.ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Informacion,
                                                               "" & _
                                                               "Idioma configurado para próxima sesión: " & IIf(idioma = 1, "Castellano", "Galego") & _
                                                               "<br></br>" & _
                                                               "Autorización envío administración: " & IIf(siEnvioAdministracion = 1, "Activada para novos traballos", "Desactivada"))
            End If
        Catch ex As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dTable, ex.Message)
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTable, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The message table is added in Finally as a copy, because a DataTable can belong to
            ' only one DataSet. On failure the exception still propagates, so callers receive the
            ' DataSet only on success.
            dsetDatosUsuarioConfig.Tables.Add(dTable.Copy)
        End Try
        Return dsetDatosUsuarioConfig
    End Function
    ''' <summary>
    ''' Same shape as the update method but without the write: the configuration rows plus the
    ''' message table.
    ''' </summary>
    Public Function GetConfiguracionesUsuarioWebCe(ByVal sid As String) As DataSet
        Dim dsetDatosUsuarioConfig As New DataSet
        Dim dbCmd As IDbCommand
        Dim dTable As New DataTable
        Try
            dTable = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            dbCmd = Consultas.dbCmdSelectDatosUsuarioConfiguraciones(sid)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsetDatosUsuarioConfig, "DatosConfiguracionesUsuario")
        Catch ex As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dTable, ex.Message)
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTable, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dsetDatosUsuarioConfig.Tables.Add(dTable.Copy)
        End Try
        Return dsetDatosUsuarioConfig
    End Function
    Public Function GetConfiguracionesIdEntidadPropietarioWebCe(ByVal iIdEntidadPropietario As Integer) As DataSet
        'Funcion que se usa para cuando un administrador quiere enviar un mensaje en nombre de otro colegiado.
        Dim dsetDatosUsuarioConfig As New DataSet
        Dim dbCmd As IDbCommand
        Dim dTable As New DataTable
        Try
            dTable = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            ' The configuration query is built from the owner's entity id rather than from a
            ' session id.
            dbCmd = Consultas.dbCmdSelectDatosUsuarioConfiguraciones(iIdEntidadPropietario)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsetDatosUsuarioConfig, "DatosConfiguracionesUsuario")
        Catch ex As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dTable, ex.Message)
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTable, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dsetDatosUsuarioConfig.Tables.Add(dTable.Copy)
        End Try
        Return dsetDatosUsuarioConfig
    End Function
    Public Function ActualizarConfiguracionSesionWebCe(ByVal sid As String, ByVal iIdiomaActual As Byte) As DataSet
        'Funcion que se usa para indicar que el usaurio ha cambiado de idioma para la navegacion web. Está definido en la SesionWeb TVP_SESION_WEB.
        Dim dsetDatosUsuarioConfig As New DataSet
        Dim dTable As New DataTable
        Try
            dTable = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            ' Only the session's current language is written and no configuration rows are
            ' reloaded, so the returned DataSet holds just the message table.
            Database("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateSesionWebIdiomaActual(sid, iIdiomaActual))
        Catch ex As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dTable, ex.Message)
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTable, ex.Message)
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dsetDatosUsuarioConfig.Tables.Add(dTable.Copy)
        End Try
        Return dsetDatosUsuarioConfig
    End Function
    ''' <summary>
    ''' The password is hashed before the lookup. If a user row is found, its id column is used to
    ''' fetch or create the configuration table, which is added as a copy. Errors are logged and
    ''' whatever was loaded so far is returned.
    ''' </summary>
    Public Function ObtenerDatosUsuarioValidadoWeb(ByVal sUsername As String, ByVal sPassword As String) As DataSet
        Dim bExisteUsuario As Boolean = False
        Dim dSet As New DataSet
        Try
            Dim dbCmd As IDbCommand = Consultas.dbCmdSelectDatosUsuarioValidadoWeb(sUsername,
                                   Generic.ServiceComponents.Utilities.CalcularHash(sPassword))
            Dim dset_aux As New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dset_aux, "DatosUsuarioValidado")
            dSet = dset_aux
            If dSet.Tables("DatosUsuarioValidado").Rows.Count > 0 Then
                Dim dt_datos_configuraciones As DataTable = ObtenerDatosConfiguracionesUsuarioWeb(dSet.Tables("DatosUsuarioValidado").Rows.Item(0).Item("id"))
                dSet.Tables.Add(dt_datos_configuraciones.Copy)
            End If
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            bExisteUsuario = False
        End Try
        Return dSet
    End Function
    Public Function ObtenerDatosDeIdUsuarioWeb(ByVal sUserId As String) As DataSet
        Dim bExisteUsuario As Boolean = False
        Dim dSet As New DataSet
        Try
            Dim dbCmd As IDbCommand = Consultas.dbCmdSelectDatosUsuarioValidadoWeb(sUserId)
            Dim dset_aux As New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dset_aux, "DatosUsuarioValidado")
            dSet = dset_aux
            ' The last-connection date is updated and the configuration is attached for the given
            ' id without first checking how many user rows were loaded.
            Database("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateFechaUltimaconexionsUsuarioValidadoWeb(sUserId))
            Dim dt_datos_configuraciones As DataTable = ObtenerDatosConfiguracionesUsuarioWeb(sUserId)
            dSet.Tables.Add(dt_datos_configuraciones.Copy)
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            bExisteUsuario = False
        End Try
        Return dSet
    End Function
    Public Function ObtenerTokenClienteUsuarioWeb(ByVal sUserId As String) As DataSet
        Dim dSetToken As New DataSet
        Try
            ' An empty token asks the query for the user's token data, while
            ' ComprobarTokenClienteUsuarioWeb passes a real token to the same query.
            Dim dbCmd As IDbCommand = Consultas.dbCmdSelectTokenClienteUsuarioWeb(sUserId, "")
            dSetToken = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetToken, "TokenUsuario")
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
        End Try
        Return dSetToken
    End Function
    Public Function ComprobarTokenClienteUsuarioWeb(ByVal sUserId As String, ByVal sToken As String) As DataSet
        Dim dSetToken As New DataSet
        Try
            Dim dbCmd As IDbCommand = Consultas.dbCmdSelectTokenClienteUsuarioWeb(sUserId, sToken)
            dSetToken = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetToken, "TokenUsuario")
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
        End Try
        Return dSetToken
    End Function
    Public Function EliminarTokenClienteUsuarioWeb(ByVal sUserId As String) As Integer
        Dim iResult As Integer
        Try
            Dim dbCmd As IDbCommand = Consultas.dbCmdDeleteTokenClienteUsuarioWeb(sUserId)
            ' Returns ExecuteQuery's result; if the delete fails, the error is logged and 0 is
            ' returned.
            iResult = Database("DBCentral").ExecuteQuery(dbCmd)
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
        End Try
        Return iResult
    End Function
    Public Function InsertarTokenClienteUsuarioWeb(ByVal sUserId As String, ByVal sTokenKey As String, ByVal dtIssuedOn As Date, ByVal dtExpiresOn As Date, ByVal dtCreatedOn As Date) As Integer
        Dim iResult As Integer
        Try
            ' New tokens are stored with the fixed state value 2.
            Dim iAbierto As Byte = 2
            Dim dbCmd As IDbCommand = Consultas.dbCmdInsertTokenClienteUsuarioWeb(sUserId, sTokenKey, dtIssuedOn, dtExpiresOn, dtCreatedOn, iAbierto)
            iResult = Database("DBCentral").ExecuteQuery(dbCmd)
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
        End Try
        Return iResult
    End Function
    Public Function ActualizarFechaExpiracionTokenCliente(ByVal sUserId As String, ByVal sTokenKey As String, ByVal dtIssuedOn As Date, ByVal dtNewExpiresOn As Date, ByVal dtNewUpdateExpirationOn As Date) As Integer
        Dim iResult As Integer
        Try
            Dim dbCmd As IDbCommand = Consultas.dbCmdUpdateFechaExpiracionTokenCliente(sUserId, sTokenKey, dtIssuedOn, dtNewExpiresOn, dtNewUpdateExpirationOn)
            ' Returns ExecuteQuery's result for the expiry update, or 0 after logging a failure.
            iResult = Database("DBCentral").ExecuteQuery(dbCmd)
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
        End Try
        Return iResult
    End Function

    ''' <summary>
    ''' Ensures a configuration row exists when it can: if the first load finds none, a default row
    ''' is inserted and the same table name is loaded again. Errors are logged, and the table is
    ''' still returned if it was loaded.
    ''' </summary>
    Private Function ObtenerDatosConfiguracionesUsuarioWeb(ByVal suserid As String) As DataTable
        Dim dsetDatosUsuarioConfig As New DataSet
        Try
            Dim dbCmd As IDbCommand = Consultas.dbCmdSelectDatosUsuarioConfiguraciones(suserid)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsetDatosUsuarioConfig, "DatosConfiguracionesUsuario")
            If dsetDatosUsuarioConfig.Tables("DatosConfiguracionesUsuario").Rows.Count = 0 Then
                Database("DBCentral").ExecuteQuery(Consultas.dbCmdInsertDatosUsuarioConfiguraciones(suserid))
                dbCmd = Consultas.dbCmdSelectDatosUsuarioConfiguraciones(suserid)
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dsetDatosUsuarioConfig, "DatosConfiguracionesUsuario")
            End If
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
        End Try
        ' Tables(name) returns Nothing when the load never created the table.
        Return dsetDatosUsuarioConfig.Tables("DatosConfiguracionesUsuario")
    End Function

    ''' <summary>
    ''' Returns the session rows for the token, or Nothing if loading failed before the table was
    ''' created.
    ''' </summary>
    Public Function ObtenerDatosSesionUsuarioWeb(ByVal sTokenId As String) As DataTable
        Dim dsetDatosUsuarioSesion As New DataSet
        Try
            Dim dbCmd As IDbCommand = Consultas.dbCmdSelectDatosUsuarioSesion(sTokenId)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsetDatosUsuarioSesion, "DatosSesionUsuario")
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
        End Try
        Return dsetDatosUsuarioSesion.Tables("DatosSesionUsuario")
    End Function

End Class
