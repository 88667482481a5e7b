' Builds, without running them, the SQL commands the security layer issues against the database
' registered as "DBCentral". These cover inserts of functionalities and their per-language names,
' reads of languages, functionalities, roles, users and permissions, changes to permission rows,
' and the Contrasena lookup used to validate a user. Each function renders its arguments through
' that database's QueryLiteral helpers, concatenates them into one statement and returns an
' unexecuted IDbCommand for the caller to run and dispose. The two Friend dispatchers choose a SQL
' Server or an OLE DB variant from CurrentDBProvider, because each provider reads a different user
' table. Every builder logs a failure with its arguments through LogServer and surfaces it as a
' LogSavedException, so callers need to catch only that one type.
Imports System.Text
Imports System.Data
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Log.Server.LogServer
Imports Generic.Security

Partial Public Module Consultas

#Region " Insert "

    ''' <summary>
    ''' Positional INSERT with no column list, so the five values must stay in the table's column
    ''' order: id, description, key, the current time, then the user. Adding or reordering columns
    ''' in TIPOS_SEG_Funcionalidades means changing these Append calls to match.
    ''' </summary>
    Public Function dbCmdInsertFuncionalidad( _
            ByVal iId_Funcionalidad As Integer, _
            ByVal sDescripcion As String, _
            ByVal lClaveFuncionalidad As Long, _
            ByVal sUsuario As String _
        ) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            ' The constructor argument is only an initial capacity, and the builder grows as the
            ' statement is appended.
            sbSQL = New StringBuilder(6)

            sbSQL.Append("INSERT INTO TIPOS_SEG_Funcionalidades VALUES(")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iId_Funcionalidad) & ",")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion) & ",")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(lClaveFuncionalidad) & ",")
            ' Now is read while the command is built, not when it runs, so a command executed
            ' later carries its build time.
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDate(Now) & ",")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As LogSavedException
            ' A LogSavedException means the error is already in the log, so it is passed on as is
            ' instead of falling into the general handler below and being logged a second time.
            Throw ex
        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            ' The arguments are logged with the exception so a failed build can be reproduced from
            ' the log alone. The caller then receives a LogSavedException it can recognise as
            ' already recorded.
            LogServer.SaveErrorInLogFile(ex, _
                    iId_Funcionalidad, _
                    sDescripcion, _
                    lClaveFuncionalidad, _
                    sUsuario)
            Throw New LogSavedException("Error al crear la SQL para insertar una Funcionalidad.")
        Finally
            sbSQL = Nothing
        End Try

        ' On success the caller owns the returned command and must execute and dispose it. Nothing
        ' in this module keeps a reference to it.
        Return dbcmd

    End Function

    ''' <summary>
    ''' Selects the query variant that matches the configured provider: SQL Server reads
    ''' seg_usuarios joined with the delegation table, and any other provider reads the simpler
    ''' usuarios table. The two variants return different column sets, and id_entidad is the first
    ''' column in both.
    ''' </summary>
    Friend Function dbCmdSelectDatosUsuario(ByVal sUsuario As String) As IDbCommand
        Try
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectDatosUsuarioSqlServer(sUsuario)
            Else
                Return dbCmdSelectDatosUsuarioOleDB(sUsuario)
            End If
        Catch ex As Exception
            ' Any exception here is logged and replaced by a new LogSavedException without a
            ' message. This includes a LogSavedException already raised by the chosen builder.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns the user's entity, delegation id and delegation code. It uses an implicit comma join
    ''' on id_entidad_delegacion, so a user whose delegation has no row in
    ''' datos_entidades_colegios_delegaciones yields no rows at all, not a row with empty columns.
    ''' </summary>
    Public Function dbCmdSelectDatosUsuarioSqlServer(ByVal sIdUsuario As String) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(155)
            sbSQL.Append("SELECT seg_usuarios.id_entidad,seg_usuarios.id_entidad_delegacion, codigo_delegacion ")
            sbSQL.Append("FROM seg_usuarios, datos_entidades_colegios_delegaciones ")
            ' The user name goes through the provider's literal helper instead of being
            ' concatenated raw, like every string argument in this module.
            sbSQL.Append("WHERE id_nombre_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sIdUsuario) & " ")
            sbSQL.Append(" and seg_usuarios.id_entidad_delegacion=datos_entidades_colegios_delegaciones.id_entidad_delegacion ")
            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbcmd
    End Function
    ''' <summary>
    ''' Lists every delegation linked to the user through seg_usuarios_Delegaciones, with its code
    ''' and name. The third join requires the delegation id to also appear as id_entidad in
    ''' datos_entidades_organismos, so a delegation missing there drops out of the result.
    ''' </summary>
    Public Function dbCmdSelectDatosUsuarioDelegaciones(ByVal sIdUsuario As String) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(155)
            sbSQL.Append("SELECT seg_usuarios_delegaciones.id_entidad_delegacion, codigo_delegacion, nombre ")
            sbSQL.Append("FROM seg_usuarios_Delegaciones, datos_entidades_colegios_delegaciones, datos_entidades_organismos  ")
            sbSQL.Append("WHERE id_nombre_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sIdUsuario) & " ")
            sbSQL.Append(" and seg_usuarios_delegaciones.id_entidad_delegacion=datos_entidades_colegios_delegaciones.id_entidad_delegacion ")
            sbSQL.Append(" and datos_entidades_colegios_delegaciones.id_entidad_delegacion=datos_entidades_organismos.id_entidad ")
            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbcmd
    End Function
    ''' <summary>
    ''' The OLE DB counterpart returns only id_entidad from usuarios. Code that must work with both
    ''' providers should therefore read nothing beyond the first column of dbCmdSelectDatosUsuario's
    ''' result.
    ''' </summary>
    Public Function dbCmdSelectDatosUsuarioOleDB(ByVal sIdUsuario As String) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(155)
            sbSQL.Append("SELECT id_entidad ")
            sbSQL.Append("FROM usuarios ")
            sbSQL.Append("WHERE id_nombre_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sIdUsuario) & " ")
            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
        Return dbcmd
    End Function


    ''' <summary>
    ''' Positional INSERT of one localized name for a functionality, in the column order id,
    ''' language, name, current time, user. Each functionality needs one row per language, or it
    ''' disappears from the language-filtered selects below.
    ''' </summary>
    Public Function dbCmdInsertFuncionalidadIdioma( _
        ByVal lId_Funcionalidad As Integer, _
        ByVal iId_Idioma As Integer, _
        ByVal sNombre As String, _
        ByVal sUsuario As String _
    ) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(6)

            sbSQL.Append("INSERT INTO TIPOS_SEG_Funcionalidades_Idiomas VALUES(")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(lId_Funcionalidad) & ",")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iId_Idioma) & ",")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNombre) & ",")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDate(Now) & ",")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As LogSavedException
            ' Already logged upstream, so it is rethrown without logging again.
            Throw ex
        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, _
                    lId_Funcionalidad, _
                    iId_Idioma, _
                    sNombre, _
                    sUsuario)
            Throw New LogSavedException("Error al crear la SQL para insertar una Funcionalidad.")
        Finally
            sbSQL = Nothing
        End Try

        Return dbcmd

    End Function

#End Region

#Region " Select "

    ''' <summary>
    ''' Reads every language with no filter or ORDER BY, so callers must not rely on row order.
    ''' </summary>
    Public Function dbCmdSelectIdiomas() As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(2)
            sbSQL.Append("SELECT Id_Idioma ,Nombre ")
            sbSQL.Append("FROM Tipos_idiomas ")

            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException("Error al crear la SQL para seleccionar los idiomas.")
        Finally
            sbSQL = Nothing
        End Try

        Return dbcmd

    End Function

    ''' <summary>
    ''' Returns ids and names in one language only. A functionality without a row for iId_Idioma in
    ''' TIPOS_SEG_Funcionalidades_idiomas is not returned at all.
    ''' </summary>
    Public Function dbCmdSelectFuncionalidades(ByVal iId_Idioma As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(3)
            sbSQL.Append("SELECT Id_Funcionalidad , Nombre ")
            sbSQL.Append("FROM TIPOS_SEG_Funcionalidades_idiomas ")
            sbSQL.Append("WHERE Id_Idioma =" & Database.Item("DBCentral").QueryLiteral.FromNumber(iId_Idioma))
            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, iId_Idioma)
            Throw New LogSavedException("Error al crear la SQL para seleccionar las funcionalidades.")
        Finally
            sbSQL = Nothing
        End Try

        Return dbcmd

    End Function

    ''' <summary>
    ''' Produces a single scalar: the SUM of clavepotenciadedos over every permission row of the
    ''' user joined to its functionality.
    ''' </summary>
    Public Function dbCmdSelectPermisosDeUsuario(ByVal sUsuario As String) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(4)
            ' For example, permission rows whose functionalities have keys 1 and 4 give 5. A user
            ' with no permission rows gives SQL NULL rather than 0, and the caller has to handle
            ' that value. A duplicated permission row would add its key twice.
            sbSQL.Append("SELECT sum ( fun.clavepotenciadedos ) ")
            sbSQL.Append("FROM TIPOS_SEG_Funcionalidades AS fun , seg_permisos AS per ")
            sbSQL.Append("WHERE fun.id_funcionalidad = per.id_funcionalidad AND per.Id_Nombre_Usuario ")
            sbSQL.Append("= " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, sUsuario)
            Throw New LogSavedException("Error al crear la SQL para seleccionar los permisos de un usuario.")
        Finally
            sbSQL = Nothing
        End Try

        Return dbcmd

    End Function
    ''' <summary>
    ''' Lists the full seg_usuarios rows of active users holding the functionality, ordered by user
    ''' name. It can optionally be narrowed to one delegation.
    ''' </summary>
    Public Function dbCmdSelectUsuariosConFuncionalidad(ByVal iFuncionalidad As Integer, ByVal iIdDelegacion As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(400)
            ' DISTINCT is required because the joins to permisos and delegaciones produce one row
            ' per matching combination. Without it, a user assigned to several delegations would
            ' appear once per delegation.
            sbSQL.Append("  select distinct u.*  ")
            sbSQL.Append("FROM seg_usuarios u, seg_permisos p,seg_usuarios_Delegaciones d  ")
            sbSQL.Append("WHERE u.id_nombre_usuario = p.id_nombre_usuario ")
            sbSQL.Append(" AND d.id_nombre_usuario = u.id_nombre_usuario ")
            sbSQL.Append(" AND p.id_funcionalidad= " & Database.Item("DBCentral").QueryLiteral.FromString(iFuncionalidad) & " ")
            ' A delegation id of zero or less adds no delegation filter, so the query then covers
            ' users of every delegation.
            If (iIdDelegacion > 0) Then
                sbSQL.Append("AND d.id_entidad_delegacion= " & Database.Item("DBCentral").QueryLiteral.FromString(iIdDelegacion) & " ")
            End If
            sbSQL.Append(" AND activo=1 ")
            sbSQL.Append(" order by u.id_nombre_usuario ")
            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException("Error al crear la SQL para seleccionar los permisos de un usuario.")
        Finally
            sbSQL = Nothing
        End Try

        Return dbcmd
    End Function

    ''' <summary>
    ''' Same join and active filter as dbCmdSelectUsuariosConFuncionalidad, but with no delegation
    ''' parameter. It returns only the id_entidad and user-name pairs.
    ''' </summary>
    Public Function dbCmdSelectUsuariosActivosConFuncionalidad(ByVal iFuncionalidad As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(400)
            ' DISTINCT collapses the duplicates the delegation join creates. A user still appears
            ' once per distinct id_entidad value it matches.
            sbSQL.Append("  select distinct id_entidad,u.id_nombre_usuario  ")
            sbSQL.Append("FROM seg_usuarios u, seg_permisos p,seg_usuarios_Delegaciones d  ")
            sbSQL.Append("WHERE u.id_nombre_usuario = p.id_nombre_usuario ")
            sbSQL.Append(" AND d.id_nombre_usuario = u.id_nombre_usuario ")
            sbSQL.Append(" AND p.id_funcionalidad= " & Database.Item("DBCentral").QueryLiteral.FromString(iFuncionalidad) & " ")
            sbSQL.Append(" AND activo=1 ")
            sbSQL.Append(" order by u.id_nombre_usuario ")
            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException("Error al crear la SQL para seleccionar los permisos de un usuario.")
        Finally
            sbSQL = Nothing
        End Try

        Return dbcmd
    End Function
    ''' <summary>
    ''' Returns COUNT(*) of SEG_Usuarios rows with this name, so callers test for zero to decide
    ''' existence. Unlike the validation queries, it counts the user whether active or not.
    ''' </summary>
    Public Function dbCmdSelectUsuario(ByVal sUsuario As String) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(3)
            sbSQL.Append("SELECT COUNT ( * ) ")
            sbSQL.Append("FROM SEG_Usuarios ")
            sbSQL.Append("WHERE Id_Nombre_Usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, sUsuario)
            Throw New LogSavedException("Error al crear la SQL para seleccionar un usuario.")
        Finally
            sbSQL = Nothing
        End Try

        Return dbcmd

    End Function
    ''' <summary>
    ''' Same existence count against the OLE DB Usuarios table. No dispatcher in this module routes
    ''' to it, so the caller chooses between this and dbCmdSelectUsuario.
    ''' </summary>
    Public Function dbCmdSelectUsuarioOleDb(ByVal sUsuario As String) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(3)
            sbSQL.Append("SELECT COUNT ( * ) ")
            sbSQL.Append("FROM Usuarios ")
            sbSQL.Append("WHERE Id_Nombre_Usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, sUsuario)
            Throw New LogSavedException("Error al crear la SQL para seleccionar un usuario.")
        Finally
            sbSQL = Nothing
        End Try

        Return dbcmd

    End Function
    ''' <summary>
    ''' Returns the functionality ids and observations of the user's permission rows, not their
    ''' names. To show names in a language, pair it with dbCmdSelectFuncionalidades.
    ''' </summary>
    Public Function dbCmdSelectNombreDePermisosDeUsuario(ByVal sUsuario As String, ByVal iId_Idioma As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(6)
            sbSQL.Append("SELECT Id_Funcionalidad , Observaciones ")
            sbSQL.Append("FROM ")
            sbSQL.Append("seg_permisos ")
            sbSQL.Append("WHERE id_nombre_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)


        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, sUsuario, iId_Idioma)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return dbcmd

    End Function

#End Region

#Region " Insert, Delete, Update "


    ''' <summary>
    ''' Positional INSERT into seg_permisos in the column order user, functionality, observations,
    ''' current time, modifying user. Two user names are involved: the one receiving the permission
    ''' and the one recorded as making the change.
    ''' </summary>
    Public Function dbCmdInsertPermisos( _
            ByVal sUsuario As String, _
            ByVal iId_Funcionalidad As Integer, _
            ByVal sObservaciones As String, _
            ByVal sUsuarioModificacion As String _
    ) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(3)
            sbSQL.Append("INSERT INTO seg_permisos VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId_Funcionalidad) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sObservaciones) & " ")
            sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDate(Now) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuarioModificacion) & " )")
            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, _
                    sUsuario, _
                    iId_Funcionalidad, _
                    sObservaciones, _
                    sUsuarioModificacion)
            Throw New LogSavedException("Error al crear la SQL que inserta los permisos.")
        Finally
            sbSQL = Nothing
        End Try

        Return dbcmd

    End Function

    ''' <summary>
    ''' Deletes the given user's permissions whose functionality id is in a comma-separated list.
    ''' The list text is never inserted directly: it is rebuilt from the numbers that parse.
    ''' </summary>
    Public Function dbCmdDeletePermisos(ByVal sUsuario As String, ByVal sClausulaIn As String) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(4)
            sbSQL.Append("DELETE ")
            sbSQL.Append("FROM seg_permisos ")
            ' The WHERE clause deliberately ends in AND, so the IN condition appended below is
            ' always part of the statement.
            sbSQL.Append("WHERE Id_Nombre_Usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " AND ")

            Dim sbIn As New StringBuilder
            If sClausulaIn IsNot Nothing Then
                ' A Nothing list skips the loop and leaves sbIn empty.
                For Each sValor As String In sClausulaIn.Split(","c)
                    Dim lValor As Long
                    ' Each item is trimmed of spaces and single quotes and kept only if it parses
                    ' as a Long. For example, "'3', 5,abc" becomes 3,5, and "abc" is discarded
                    ' silently.
                    If Long.TryParse(sValor.Trim().Trim("'"c), lValor) Then
                        If sbIn.Length > 0 Then sbIn.Append(",")
                        sbIn.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(lValor))
                    End If
                Next
            End If

            ' When no item parses, the parentheses after IN are left empty.
            sbSQL.Append("id_funcionalidad IN ( " & sbIn.ToString & ") ")
            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, sUsuario, sClausulaIn)
            Throw New LogSavedException("Error al crear la SQL que borra permisos.")
        Finally
            sbSQL = Nothing
        End Try

        Return dbcmd

    End Function

    ''' <summary>
    ''' Locates the row by user and current functionality id, then rewrites the observations and the
    ''' functionality id and stamps the time and modifying user. Pass the same id in both
    ''' functionality arguments to change only the observations.
    ''' </summary>
    Public Function dbCmdUpdatePermisos( _
            ByVal sUsuario As String, _
            ByVal iId_Funcionalidad As Integer, _
            ByVal iId_NuevaFuncionalidad As Integer, _
            ByVal sObservaciones As String, _
            ByVal sUsuarioModificacion As String _
    ) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(5)
            sbSQL.Append("UPDATE seg_permisos SET observaciones = " & Database.Item("DBCentral").QueryLiteral.FromString(sObservaciones) & " ")
            sbSQL.Append(", id_funcionalidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId_NuevaFuncionalidad) & " ")
            sbSQL.Append(", ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDate(Now) & " ")
            sbSQL.Append(", ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuarioModificacion) & " ")
            sbSQL.Append("WHERE Id_Nombre_Usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " AND ")
            sbSQL.Append("ID_FUNCIONALIDAD = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId_Funcionalidad) & " ")

            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, _
                        sUsuario, _
                        iId_Funcionalidad, _
                        sObservaciones, _
                        sUsuarioModificacion)
            Throw New LogSavedException("Error al crear la SQL que actualiza permisos.")
        Finally
            sbSQL = Nothing
        End Try

        Return dbcmd

    End Function

#End Region

#Region " Roles "

    ''' <summary>
    ''' Reads the role ids and names for one language. Roles without a name in that language are
    ''' absent.
    ''' </summary>
    Public Function dbCmdSelectRoles(ByVal iId_Idioma As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(3)
            sbSQL.Append("SELECT Id_Rol , Nombre ")
            sbSQL.Append("FROM Tipos_Seg_Roles_Idiomas ")
            sbSQL.Append("WHERE id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId_Idioma) & " ")
            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, iId_Idioma)
            Throw New LogSavedException("Error al crear la SQL que selecciona los roles.")
        Finally
            sbSQL = Nothing
        End Try

        Return dbcmd

    End Function

    ''' <summary>
    ''' Lists the functionalities attached to a role, each with its name in the requested language
    ''' and the observations stored on the role link. A functionality that lacks a name in that
    ''' language is left out, even though it belongs to the role.
    ''' </summary>
    Public Function dbCmdSelectFuncionalidadesRoles(ByVal iId_Rol As Integer, ByVal iId_Idioma As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(6)
            sbSQL.Append("SELECT funidi.id_funcionalidad , funidi.nombre, funrol.Observaciones  ")
            sbSQL.Append("FROM seg_funcionalidades_roles AS funrol , TIPOS_SEG_Funcionalidades AS fun ")
            sbSQL.Append(", TIPOS_SEG_Funcionalidades_idiomas AS funidi ")
            sbSQL.Append("WHERE funrol.id_rol = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId_Rol) & " AND funrol.id_funcionalidad ")
            sbSQL.Append("= fun.id_funcionalidad AND fun.id_funcionalidad = funidi.id_funcionalidad ")
            sbSQL.Append("AND funidi.id_idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iId_Idioma) & " ")
            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, iId_Rol, iId_Idioma)
            Throw New LogSavedException("Error al crear la SQL que selecciona las funcionalidades de un rol.")
        Finally
            sbSQL = Nothing
        End Try

        Return dbcmd

    End Function

#End Region

#Region " Autentificacion "

    ''' <summary>
    ''' Chooses the SQL Server or OLE DB form of the validation query by provider. Both return a
    ''' single Contrasena column, so callers read the result the same way.
    ''' </summary>
    Friend Function dbCmdSelectUsuarioAValidar(ByVal sUsuario As String) As IDbCommand
        Try
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectUsuarioAValidarSqlServer(sUsuario)
            Else
                Return dbCmdSelectUsuarioAValidarOleDB(sUsuario)
            End If
        Catch ex As Exception
            ' Any exception here is logged and replaced by a new LogSavedException without a
            ' message, even one the chosen builder already logged.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Fetches the stored Contrasena of an active user. The comparison with the supplied value
    ''' happens in the caller, not in SQL. An unknown or inactive user yields zero rows, which the
    ''' caller must treat as a failed validation.
    ''' </summary>
    Public Function dbCmdSelectUsuarioAValidarSqlServer(ByVal sUsuario As String) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(4)
            sbSQL.Append("SELECT Contrasena ")
            sbSQL.Append("FROM seg_usuarios ")
            sbSQL.Append("WHERE Id_Nombre_Usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " AND ")
            ' FromBoolean renders true in the form the current provider expects for the ACTIVO
            ' column.
            sbSQL.Append("ACTIVO = " & Database.Item("DBCentral").QueryLiteral.FromBoolean(True) & " ")
            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, sUsuario)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return dbcmd

    End Function
    ''' <summary>
    ''' Reads the Validacion_Windows column for an active user from seg_usuarios. It has no OLE DB
    ''' counterpart and is not routed through a dispatcher. Zero rows means the user is unknown or
    ''' inactive.
    ''' </summary>
    Public Function dbCmdSelectUsuarioValidacionWindows(ByVal sUsuario As String) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(4)
            sbSQL.Append("SELECT Validacion_Windows ")
            sbSQL.Append("FROM seg_usuarios ")
            sbSQL.Append("WHERE Id_Nombre_Usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " AND ")
            sbSQL.Append("ACTIVO = " & Database.Item("DBCentral").QueryLiteral.FromBoolean(True) & " ")
            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, sUsuario)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return dbcmd

    End Function
    ''' <summary>
    ''' The OLE DB validation query reads the usuarios table and filters on its activado column with
    ''' a literal 1, not FromBoolean. It still returns a single Contrasena column, as the SQL Server
    ''' form does.
    ''' </summary>
    Public Function dbCmdSelectUsuarioAValidarOleDB(ByVal sUsuario As String) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim dbcmd As IDbCommand

        Try
            sbSQL = New StringBuilder(4)
            sbSQL.Append("SELECT Contrasena ")
            sbSQL.Append("FROM usuarios ")
            sbSQL.Append("WHERE Id_Nombre_Usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " AND ")
            sbSQL.Append("activado = 1 ")
            dbcmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex, sUsuario)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return dbcmd

    End Function
#End Region

End Module
