' Builds, without running them, the IDbCommand objects that read and write users, their
' permissions and delegations, signed-data transformations, certificates and signed elements in
' the "DBCentral" database. Each builder writes its SQL in a StringBuilder and embeds every value
' as a literal made by that database's QueryLiteral helpers. It then returns the command from
' NewCommand to the caller, who executes it. The dispatchers (dbCmdSelectUsuarios,
' dbCmdInsertUsuarios, dbCmdUpdateEstadoUsuarios, dbCmdUpdatePasswordUsuarios) check
' CurrentDBProvider and choose the SqlServer builder, which uses the seg_usuarios tables, or the
' OleDB builder, which uses the usuarios table. Each error is logged and then rethrown as
' LogSavedException.
Imports SolteVan.ComponentesDeServidor.DatosEntidad
Imports Generic.Log
Imports Generic.Log.Server.LogServer
Imports Generic.Databases
Imports Generic.Databases.Database

Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Module Consultas

  ''' <summary>
  ''' Checks whether one user holds one functionality: it joins permissions to users and
  ''' functionalities and filters on both. For example, user "ana" with key 4 gives one row if ana
  ''' has a permission whose functionality's ClavePotenciaDeDos is 4, and an empty result otherwise.
  ''' </summary>
  Public Function dbCmdSelectUsuarioFuncionalidad( _
      ByVal sUsuario As String, _
      ByVal iClavePotenciaDos As Integer) _
      As IDbCommand

    Dim dbcmdCommand As IDbCommand
    Dim sbSQL As New Text.StringBuilder(608)

    Try

      sbSQL.Append(" SELECT TIPOS_SEG_Funcionalidades.ClavePotenciaDeDos, SEG_Usuarios.Id_Nombre_Usuario ")
      sbSQL.Append(" FROM SEG_Permisos INNER JOIN ")
      sbSQL.Append(" SEG_Usuarios ON SEG_Permisos.Id_Nombre_Usuario = SEG_Usuarios.Id_Nombre_Usuario INNER JOIN ")
      sbSQL.Append(" TIPOS_SEG_Funcionalidades ON SEG_Permisos.Id_Funcionalidad = TIPOS_SEG_Funcionalidades.Id_Funcionalidad ")
      ' This fragment starts with no space because the previous append already ends with one.
      sbSQL.Append("WHERE ( TIPOS_SEG_Funcionalidades.clavepotenciadedos = " & Database("DBCentral").QueryLiteral.FromNumber(iClavePotenciaDos) & ")")
      sbSQL.Append(" AND ( seg_usuarios.id_nombre_usuario = " & Database("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

      dbcmdCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

    Catch oEx As Exception
      ' A command is only disposed here if one was assigned. The LogSavedException thrown below
      ' does not receive oEx, so callers get only the signal that the error is already in the log.
      If dbcmdCommand IsNot Nothing Then
        dbcmdCommand.Dispose()
        dbcmdCommand = Nothing
      End If
      'Save the error in the Log File
      SaveErrorInLogFile(oEx)
      'Throw OUR exception
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    ' Nothing here disposes the command on success, so it belongs to the caller once returned.
    Return dbcmdCommand

  End Function

  ''' <summary>
  ''' Lists every user with its active state, in the shape the current provider needs. A failure in
  ''' the chosen builder is already logged there; it is caught here too, logged again and replaced
  ''' by a LogSavedException without a message.
  ''' </summary>
  Friend Function dbCmdSelectUsuarios() As IDbCommand
    Try

      ' Any provider other than SqlServer takes the OLE DB branch, not only OLE DB itself.
      If Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
        Return dbCmdSelectUsuariosSqlServer()
      Else
        Return dbCmdSelectUsuariosOleDB()
      End If

    Catch oEx As Exception
      'Save the error in the Log File
      SaveErrorInLogFile(oEx)
      'Throw OUR exception
      Throw New LogSavedException
    End Try

  End Function


  ''' <summary>
  ''' Lists the users attached to one delegation through seg_usuarios_delegaciones, along with their
  ''' entity and the delegation code.
  ''' </summary>
  Public Function dbCmdSelectUsuariosDelegacion( _
  ByVal iidDelegacion As Integer) _
  As IDbCommand

    Dim dbcmdCommand As IDbCommand

    Dim sbSQL As New Text.StringBuilder(2)

    Try

      sbSQL.Append("SELECT su.id_entidad,su.Id_Nombre_Usuario ,  codigo_delegacion  ")
      sbSQL.Append("FROM seg_usuarios_delegaciones as sud, seg_usuarios su,datos_entidades_colegios_delegaciones as decd ")
      sbSQL.Append("WHERE sud.id_entidad_delegacion = decd.id_entidad_delegacion ")
      sbSQL.Append(" AND sud.id_nombre_usuario = su.id_nombre_usuario ")

      ' The integer is written as plain text rather than through QueryLiteral, so 7 gives "AND
      ' sud.id_entidad_delegacion = 7".
      sbSQL.Append("AND sud.id_entidad_delegacion = " & iidDelegacion.ToString & "")


      dbcmdCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

    Catch oEx As Exception
      If dbcmdCommand IsNot Nothing Then
        dbcmdCommand.Dispose()
        dbcmdCommand = Nothing
      End If
      'Save the error in the Log File
      SaveErrorInLogFile(oEx)
      'Throw OUR exception
      Throw New LogSavedException("Error al crear la SQL que selecciona los usuarios.")
    Finally
      sbSQL = Nothing
    End Try

    Return dbcmdCommand

  End Function
  ''' <summary>
  ''' The comma join acts as an inner join, so a user whose id_entidad_delegacion has no row in the
  ''' delegations table is left out.
  ''' </summary>
  Public Function dbCmdSelectUsuariosSqlServer() _
      As IDbCommand

    Dim dbcmdCommand As IDbCommand

    Dim sbSQL As New Text.StringBuilder(2)

    Try

      ' Converting activo to varchar returns it as text, as the OLE DB query does with its
      ' '1'/'0'. Unlike that query, this one also returns codigo_delegacion.
      sbSQL.Append("SELECT Id_Nombre_Usuario , convert(varchar,activo) as activo, codigo_delegacion ")
      sbSQL.Append("FROM seg_usuarios as su,datos_entidades_colegios_delegaciones as decd ")
      sbSQL.Append("WHERE su.id_entidad_delegacion = decd.id_entidad_delegacion ")

      dbcmdCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

    Catch oEx As Exception
      If dbcmdCommand IsNot Nothing Then
        dbcmdCommand.Dispose()
        dbcmdCommand = Nothing
      End If
      'Save the error in the Log File
      SaveErrorInLogFile(oEx)
      'Throw OUR exception
      Throw New LogSavedException("Error al crear la SQL que selecciona los usuarios.")
    Finally
      sbSQL = Nothing
    End Try

    Return dbcmdCommand

  End Function

  ''' <summary>
  ''' Reads the usuarios table, which has no delegation column, so this version returns only the
  ''' name and active state.
  ''' </summary>
  Public Function dbCmdSelectUsuariosOleDB() As IDbCommand

    Dim dbcmdCommand As IDbCommand

    Dim sbSQL As New Text.StringBuilder(2)

    Try

      sbSQL.Append("SELECT Id_Nombre_Usuario , ")
      ' iif turns the activado flag into the text '1' or '0' under the column name activo, the
      ' name the SQL Server query uses.
      sbSQL.Append("iif(activado, '1', '0') as activo ")
      sbSQL.Append("FROM usuarios ")
      ' This one account name is always excluded from the list.
      sbSQL.Append(" where id_nombre_usuario<> " & Database("DBCentral").QueryLiteral.FromString("userwebcall"))

      dbcmdCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

    Catch oEx As Exception
      If dbcmdCommand IsNot Nothing Then
        dbcmdCommand.Dispose()
        dbcmdCommand = Nothing
      End If
      'Save the error in the Log File
      SaveErrorInLogFile(oEx)
      'Throw OUR exception
      Throw New LogSavedException("Error al crear la SQL que selecciona los usuarios.")
    Finally
      sbSQL = Nothing
    End Try

    Return dbcmdCommand

  End Function


  ''' <summary>
  ''' Lists only active users (activo = 1) that have a delegation, sorted by name, for picking a
  ''' user by entity.
  ''' </summary>
  Public Function dbCmdSelectUsuariosEntidad() As IDbCommand

    Dim dbcmdCommand As IDbCommand

    Dim sbSQL As New Text.StringBuilder(2)

    Try

      ' rtrim removes trailing spaces from the name, so a padded "ana   " comes back as "ana".
      sbSQL.Append("SELECT su.id_entidad,rtrim(su.Id_Nombre_Usuario) as Id_Nombre_Usuario ")
      sbSQL.Append("FROM seg_usuarios as su,datos_entidades_colegios_delegaciones as decd ")
      sbSQL.Append("WHERE su.id_entidad_delegacion = decd.id_entidad_delegacion ")
      sbSQL.Append(" AND su.activo=1 ")
      sbSQL.Append("order by su.Id_Nombre_Usuario ")

      dbcmdCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

    Catch oEx As Exception
      If dbcmdCommand IsNot Nothing Then
        dbcmdCommand.Dispose()
        dbcmdCommand = Nothing
      End If
      'Save the error in the Log File
      SaveErrorInLogFile(oEx)
      'Throw OUR exception
      Throw New LogSavedException("Error al crear la SQL que selecciona los usuarios.")
    Finally
      sbSQL = Nothing
    End Try

    Return dbcmdCommand

  End Function


  ''' <summary>
  ''' Chooses the insert for the current provider. The OLE DB version has no delegation column, so
  ''' iCodigoDelegacion is dropped on that path.
  ''' </summary>
  Public Function dbCmdInsertUsuarios( _
      ByVal sUsuario As String, _
      ByVal sPassword As String, _
      ByVal iIdEntidad As Integer, _
      ByVal bActivo As Boolean, _
      ByVal iCodigoDelegacion As Integer, _
      ByVal sUsuarioModificacion As String) _
      As IDbCommand

    Try
      If Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
        Return dbCmdInsertUsuariosSqlServer(sUsuario, sPassword, iIdEntidad, bActivo, iCodigoDelegacion, sUsuarioModificacion)
      Else
        Return dbCmdInsertUsuariosOleDB(sUsuario, sPassword, iIdEntidad, bActivo, sUsuarioModificacion)
      End If


    Catch oEx As Exception
      'Save the error in the Log File
      SaveErrorInLogFile(oEx)
      'Throw OUR exception
      Throw New LogSavedException
    End Try

  End Function

  ''' <summary>
  ''' INSERT without a column list: the seven values must match seg_usuarios's column order, which
  ''' is name, password, entity, active, delegation code, modification date and modifying user.
  ''' </summary>
  Public Function dbCmdInsertUsuariosSqlServer( _
      ByVal sUsuario As String, _
      ByVal sPassword As String, _
      ByVal iIdEntidad As Integer, _
      ByVal bActivo As Boolean, _
      ByVal iCodigoDelegacion As Integer, _
      ByVal sUsuarioModificacion As String) _
      As IDbCommand

    Dim dbcmdCommand As IDbCommand

    Dim sbSQL As New Text.StringBuilder(3)

    Try

      ' sPassword is written exactly as passed; any encoding of it is up to the caller.
      sbSQL.Append("INSERT INTO seg_usuarios VALUES ( " & Database("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
      sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromString(sPassword) & " , " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
      sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromBoolean(bActivo) & " , " & Database("DBCentral").QueryLiteral.FromNumber(iCodigoDelegacion) & " ")
      ' Now is read when the command is built, not when it runs, so a command executed later
      ' carries the earlier time.
      sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(Now) & ", " & Database("DBCentral").QueryLiteral.FromString(sUsuarioModificacion) & " ) ")

      dbcmdCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

    Catch oEx As Exception
      ' On error the user name, active flag and modifying user are logged with the exception; the
      ' password is not.
      If dbcmdCommand IsNot Nothing Then
        dbcmdCommand.Dispose()
        dbcmdCommand = Nothing
      End If
      'Save the error in the Log File
      SaveErrorInLogFile( _
          oEx, _
          sUsuario, _
          bActivo, sUsuarioModificacion)
      'Throw OUR exception
      Throw New LogSavedException("Error al crear la SQL que inserta un usuario.")
    Finally
      sbSQL = Nothing
    End Try

    Return dbcmdCommand

  End Function


  ''' <summary>
  ''' Same positional insert into usuarios with six values, the seven of the SQL Server version
  ''' minus the delegation code.
  ''' </summary>
  Public Function dbCmdInsertUsuariosOleDB( _
      ByVal sUsuario As String, _
      ByVal sPassword As String, _
      ByVal iIdEntidad As Integer, _
      ByVal bActivo As Boolean, _
       ByVal sUsuarioModificacion As String) _
      As IDbCommand

    Dim dbcmdCommand As IDbCommand

    Dim sbSQL As New Text.StringBuilder(3)

    Try

      sbSQL.Append("INSERT INTO usuarios VALUES ( " & Database("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
      sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromString(sPassword) & " , " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
      sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromBoolean(bActivo) & " ")
      sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(Now) & ", " & Database("DBCentral").QueryLiteral.FromString(sUsuarioModificacion) & " ) ")

      dbcmdCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

    Catch oEx As Exception
      If dbcmdCommand IsNot Nothing Then
        dbcmdCommand.Dispose()
        dbcmdCommand = Nothing
      End If
      'Save the error in the Log File
      SaveErrorInLogFile( _
          oEx, _
          sUsuario, _
          bActivo, sUsuarioModificacion)
      'Throw OUR exception
      Throw New LogSavedException("Error al crear la SQL que inserta un usuario.")
    Finally
      sbSQL = Nothing
    End Try

    Return dbcmdCommand

  End Function

  ''' <summary>
  ''' Links a user to a delegation with four positional values: user, delegation code, date and
  ''' modifying user. The column order of seg_usuarios_delegaciones must match.
  ''' </summary>
  Public Function dbCmdInsertUsuarioDelegaciones( _
       ByVal sUsuario As String, _
       ByVal iCodigoDelegacion As Integer, _
       ByVal sUsuarioModificacion As String) _
       As IDbCommand

    Dim dbcmdCommand As IDbCommand

    Dim sbSQL As New Text.StringBuilder(130)

    Try

      sbSQL.Append("INSERT INTO seg_usuarios_delegaciones VALUES ( " & Database("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
      sbSQL.Append(" , " & Database("DBCentral").QueryLiteral.FromNumber(iCodigoDelegacion) & " ")
      sbSQL.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(Now) & ", " & Database("DBCentral").QueryLiteral.FromString(sUsuarioModificacion) & " ) ")

      dbcmdCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

    Catch oEx As Exception
      If dbcmdCommand IsNot Nothing Then
        dbcmdCommand.Dispose()
        dbcmdCommand = Nothing
      End If
      'Save the error in the Log File
      SaveErrorInLogFile( _
          oEx, _
          sUsuario, sUsuarioModificacion)
      'Throw OUR exception
      Throw New LogSavedException("Error al crear la SQL que inserta un usuario en una delegacion.")
    Finally
      sbSQL = Nothing
    End Try

    Return dbcmdCommand

  End Function

  ''' <summary>
  ''' Chooses the state update for the provider. The two schemas name the flag differently: activo
  ''' in seg_usuarios and activado in usuarios.
  ''' </summary>
  Friend Function dbCmdUpdateEstadoUsuarios( _
       ByVal sUsuario As String, _
       ByVal bActivo As Boolean, _
        ByVal sUsuarioModificacion As String) _
      As IDbCommand

    Try
      If Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
        Return dbCmdUpdateEstadoUsuariosSqlServer(sUsuario, bActivo, sUsuarioModificacion)
      Else
        Return dbCmdUpdateEstadoUsuariosOleDB(sUsuario, bActivo, sUsuarioModificacion)
      End If

    Catch oEx As Exception
      'Save the error in the Log File
      SaveErrorInLogFile(oEx)
      'Throw OUR exception
      Throw New LogSavedException
    End Try

  End Function

  ''' <summary>
  ''' Sets the active flag and the last-change stamp for one user by name. If no name matches, the
  ''' command changes no rows and raises no error.
  ''' </summary>
  Public Function dbCmdUpdateEstadoUsuariosSqlServer( _
      ByVal sUsuario As String, _
      ByVal bActivo As Boolean, _
      ByVal sUsuarioModificacion As String) _
      As IDbCommand

    Dim dbcmdCommand As IDbCommand

    Dim sbSQL As New Text.StringBuilder(2)

    Try

      sbSQL.Append("UPDATE seg_usuarios SET activo = " & Database("DBCentral").QueryLiteral.FromBoolean(bActivo) & " , ultima_modificacion_fecha = " & _
          Database("DBCentral").QueryLiteral.FromDate(Now) & " ")
      sbSQL.Append(", ultima_modificacion_usuario = " & Database("DBCentral").QueryLiteral.FromString(sUsuarioModificacion) & " ")
      sbSQL.Append("WHERE Id_Nombre_Usuario = " & Database("DBCentral").QueryLiteral.FromString(sUsuario) & " ")

      dbcmdCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

    Catch oEx As Exception
      If dbcmdCommand IsNot Nothing Then
        dbcmdCommand.Dispose()
        dbcmdCommand = Nothing
      End If
      'Save the error in the Log File
      SaveErrorInLogFile( _
          oEx, _
          sUsuario, bActivo, sUsuarioModificacion)
      'Throw OUR exception
      Throw New LogSavedException("Error al crear la SQL que actualiza el estado de un usuario.")
    Finally
      sbSQL = Nothing
    End Try

    Return dbcmdCommand

  End Function

  ''' <summary>
  ''' The same update as the SQL Server version, against usuarios and its activado column.
  ''' </summary>
  Public Function dbCmdUpdateEstadoUsuariosOleDB( _
       ByVal sUsuario As String, _
       ByVal bActivo As Boolean, _
        ByVal sUsuarioModificacion As String) _
       As IDbCommand

    Dim dbcmdCommand As IDbCommand

    Dim sbSQL As New Text.StringBuilder(2)

    Try

      sbSQL.Append("UPDATE usuarios SET activado = " & Database("DBCentral").QueryLiteral.FromBoolean(bActivo) & " , ultima_modificacion_fecha = " & _
          Database("DBCentral").QueryLiteral.FromDate(Now) & " ")
      sbSQL.Append(", ultima_modificacion_usuario = " & Database("DBCentral").QueryLiteral.FromString(sUsuarioModificacion) & " ")
      sbSQL.Append("WHERE Id_Nombre_Usuario = " & Database("DBCentral").QueryLiteral.FromString(sUsuario) & " ")

      dbcmdCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

    Catch oEx As Exception
      If dbcmdCommand IsNot Nothing Then
        dbcmdCommand.Dispose()
        dbcmdCommand = Nothing
      End If
      'Save the error in the Log File
      SaveErrorInLogFile( _
          oEx, _
          sUsuario, bActivo, sUsuarioModificacion)
      'Throw OUR exception
      Throw New LogSavedException("Error al crear la SQL que actualiza el estado de un usuario.")
    Finally
      sbSQL = Nothing
    End Try

    Return dbcmdCommand

  End Function

  ''' <summary>
  ''' Chooses the password update for the provider. Both builders take the same three arguments, in
  ''' the same order.
  ''' </summary>
  Friend Function dbCmdUpdatePasswordUsuarios( _
       ByVal sUsuario As String, _
       ByVal sPassword As String, _
       ByVal sUsuarioModificacion As String) _
       As IDbCommand

    Try
      If Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
        Return dbCmdUpdatePasswordUsuariosSqlServer(sUsuario, sPassword, sUsuarioModificacion)
      Else
        Return dbCmdUpdatePasswordUsuariosOleDB(sUsuario, sPassword, sUsuarioModificacion)
      End If

    Catch oEx As Exception
      'Save the error in the Log File
      SaveErrorInLogFile(oEx)
      'Throw OUR exception
      Throw New LogSavedException
    End Try

  End Function


  ''' <summary>
  ''' Replaces one user's password and stamps the change date and the modifying user. Only the table
  ''' name differs from the OLE DB version.
  ''' </summary>
  Public Function dbCmdUpdatePasswordUsuariosSqlServer(ByVal sUsurio As String, ByVal sPassword As String, ByVal sUsuarioModificacion As String) As IDbCommand
    Dim dbcmdCommand As IDbCommand
    Dim sbSQL As New System.Text.StringBuilder(3)

    Try

      sbSQL.Append("UPDATE seg_usuarios SET contrasena =" & Database("DBCentral").QueryLiteral.FromString(sPassword) & " , ultima_modificacion_fecha = ")
      sbSQL.Append(Database("DBCentral").QueryLiteral.FromDate(Now) & " , ultima_modificacion_usuario ")
      sbSQL.Append("= " & Database("DBCentral").QueryLiteral.FromString(sUsuarioModificacion) & " ")
      sbSQL.Append("WHERE Id_Nombre_Usuario = " & Database("DBCentral").QueryLiteral.FromString(sUsurio) & " ")

      dbcmdCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

    Catch oEx As Exception
      If dbcmdCommand IsNot Nothing Then
        dbcmdCommand.Dispose()
        dbcmdCommand = Nothing
      End If
      'Save the error in the Log File
      SaveErrorInLogFile( _
          oEx, sUsurio, sUsuarioModificacion)
      'Throw OUR exception
      Throw New LogSavedException("Error al crear la SQL que actualiza la password de un usuario.")
    Finally
      sbSQL = Nothing
    End Try

    Return dbcmdCommand

  End Function

  ''' <summary>
  ''' Same password update against the usuarios table.
  ''' </summary>
  Public Function dbCmdUpdatePasswordUsuariosOleDB(ByVal sUsurio As String, ByVal sPassword As String, ByVal sUsuarioModificacion As String) As IDbCommand
    Dim dbcmdCommand As IDbCommand
    Dim sbSQL As New System.Text.StringBuilder(3)

    Try

      sbSQL.Append("UPDATE usuarios SET contrasena =" & Database("DBCentral").QueryLiteral.FromString(sPassword) & " , ultima_modificacion_fecha = ")
      sbSQL.Append(Database("DBCentral").QueryLiteral.FromDate(Now) & " , ultima_modificacion_usuario ")
      sbSQL.Append("= " & Database("DBCentral").QueryLiteral.FromString(sUsuarioModificacion) & " ")
      sbSQL.Append("WHERE Id_Nombre_Usuario = " & Database("DBCentral").QueryLiteral.FromString(sUsurio) & " ")

      dbcmdCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

    Catch oEx As Exception
      If dbcmdCommand IsNot Nothing Then
        dbcmdCommand.Dispose()
        dbcmdCommand = Nothing
      End If
      'Save the error in the Log File
      SaveErrorInLogFile( _
          oEx, sUsurio, sUsuarioModificacion)
      'Throw OUR exception
      Throw New LogSavedException("Error al crear la SQL que actualiza la password de un usuario.")
    Finally
      sbSQL = Nothing
    End Try

    Return dbcmdCommand

  End Function

  ''' <summary>
  ''' This overload of dbCmdSelectUsuarios takes an entity and counts that entity's users instead of
  ''' listing them. The argument count decides which overload runs.
  ''' </summary>
  Friend Function dbCmdSelectUsuarios( _
     ByVal iIdEntidad As Integer) _
   As IDbCommand
    Try

      If Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
        Return dbCmdSelectUsuariosSqlServer(iIdEntidad)
      Else
        Return dbCmdSelectUsuariosOleDB(iIdEntidad)
      End If

    Catch oEx As Exception
      'Save the error in the Log File
      SaveErrorInLogFile(oEx)
      'Throw OUR exception
      Throw New LogSavedException
    End Try

  End Function

  ''' <summary>
  ''' Returns a single Count(*) value; 0 means the entity has no users in seg_usuarios.
  ''' </summary>
  Public Function dbCmdSelectUsuariosSqlServer( _
      ByVal iIdEntidad As Integer) _
      As IDbCommand

    Dim dbcmdCommand As IDbCommand

    Dim sbSQL As New Text.StringBuilder(70)

    Try

      sbSQL.Append("SELECT Count(*) ")
      sbSQL.Append("FROM seg_usuarios ")
      sbSQL.Append("WHERE id_entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

      dbcmdCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

    Catch oEx As Exception
      If dbcmdCommand IsNot Nothing Then
        dbcmdCommand.Dispose()
        dbcmdCommand = Nothing
      End If
      'Save the error in the Log File
      SaveErrorInLogFile(oEx)
      'Throw OUR exception
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbcmdCommand

  End Function

  ''' <summary>
  ''' Same count against usuarios.
  ''' </summary>
  Public Function dbCmdSelectUsuariosOleDB( _
      ByVal iIdEntidad As Integer) _
      As IDbCommand

    Dim dbcmdCommand As IDbCommand

    Dim sbSQL As New Text.StringBuilder(70)

    Try

      sbSQL.Append("SELECT Count(*) ")
      sbSQL.Append("FROM usuarios ")
      sbSQL.Append("WHERE id_entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

      dbcmdCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

    Catch oEx As Exception
      If dbcmdCommand IsNot Nothing Then
        dbcmdCommand.Dispose()
        dbcmdCommand = Nothing
      End If
      'Save the error in the Log File
      SaveErrorInLogFile(oEx)
      'Throw OUR exception
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbcmdCommand

  End Function


  ''' <summary>
  ''' Finds the schema and id of the transformation set for table sTabla that is in force now. The
  ''' window opens at fecha_inicial, and it closes at fecha_final or stays open when fecha_final is
  ''' NULL.
  ''' </summary>
  Public Function dbCmdSelectTransformacionDatosFirmados( _
      ByVal sTabla As String) _
      As IDbCommand

    Dim dbcmdCommand As IDbCommand
    Dim sbSQL As New System.Text.StringBuilder(750)

    Try
      ' When several rows match, TOP 1 with no ORDER BY leaves it to the database which one is
      ' returned.
      sbSQL.Append("SELECT TOP 1 transformaciones_datos_firmados.esquema, transformaciones_datos_firmados.id_transformacion ")
      sbSQL.Append("FROM transformaciones_datos_firmados ")
      sbSQL.Append("INNER JOIN transformaciones_tablas_firmadas ON ")
      sbSQL.Append("transformaciones_datos_firmados.id_transformacion ")
      sbSQL.Append("= transformaciones_tablas_firmadas.id_transformacion ")
      sbSQL.Append("WHERE ( transformaciones_tablas_firmadas.id_nombre_tabla = " & Database("DBCentral").QueryLiteral.FromString(sTabla) & " ")
      ' With the parentheses spread over these appends, the condition reads (table = x) AND (start
      ' <= now) AND (end >= now OR end IS NULL). Moving a bracket would change which rows match.
      sbSQL.Append(") AND ( transformaciones_tablas_firmadas.fecha_inicial < = " & Database("DBCentral").QueryLiteral.FromDate(Now) & " ")
      sbSQL.Append(") AND ( transformaciones_tablas_firmadas.fecha_final > = " & Database("DBCentral").QueryLiteral.FromDate(Now) & " ")
      sbSQL.Append("OR transformaciones_tablas_firmadas.fecha_final ")
      sbSQL.Append("IS NULL ) ")


      dbcmdCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

    Catch oEx As Exception
      If dbcmdCommand IsNot Nothing Then
        dbcmdCommand.Dispose()
        dbcmdCommand = Nothing
      End If
      'Save the error in the Log File
      SaveErrorInLogFile(oEx, sTabla)
      'Throw OUR exception
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbcmdCommand

  End Function

  ''' <summary>
  ''' Finds one certificate of the entity that is valid now, optionally limited to some use types.
  ''' The types arrive as strings and are turned back into SQL literals.
  ''' </summary>
  Public Function dbCmdSelectCertificadoVigentePorTipoUsoYEntidad( _
  ByVal iIdEntidad As Integer, ByVal ParamArray iTiposUso() As String) _
      As IDbCommand

    Dim dbcmdCommand As IDbCommand
    Dim sTiposUso As String
    Dim dtFechaDeSistema As DateTime
    Dim sbSQL As Text.StringBuilder
    Dim sTiposUsoLiterales() As String = Nothing

    Try
      'Se prepara en una string los tipos de uso separados por comas
      If iTiposUso IsNot Nothing Then
        ' The literal array gets one slot for each given type. With no types the ParamArray is
        ' empty and the array has no slots.
        ReDim sTiposUsoLiterales(iTiposUso.Length - 1)
        For i As Integer = 0 To iTiposUso.Length - 1
          Dim iTipoUso As Integer
          ' Text that parses as an integer becomes a number literal; anything else becomes a
          ' string literal. For example, "1", "2" and "x" give the number 1, the number 2 and a
          ' quoted x.
          If Integer.TryParse(iTiposUso(i), iTipoUso) Then
            sTiposUsoLiterales(i) = Database("DBCentral").QueryLiteral.FromNumber(iTipoUso)
          Else
            sTiposUsoLiterales(i) = Database("DBCentral").QueryLiteral.FromString(iTiposUso(i))
          End If
        Next
      End If
      sTiposUso = "(" & Join(sTiposUsoLiterales, ",") & ")"
      ' The time is taken once, so both validity bounds compare against the same instant.
      dtFechaDeSistema = DateTime.Now()

      sbSQL = New Text.StringBuilder(398)

      sbSQL.Append("SELECT TOP 1 id_certificado , numero_serie ")
      sbSQL.Append("FROM certificados ")
      sbSQL.Append("WHERE ( id_entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & ") ")

      ' Without types the IN clause is left out and a certificate of any use type matches.
      If sTiposUso <> "()" Then
        sbSQL.Append("  AND ( id_tipo_uso_certificado IN " & sTiposUso & ") ")
      End If
      sbSQL.Append(" AND ( fecha_inicio_validez <= " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaDeSistema) & ") ")
      sbSQL.Append(" AND ( fecha_fin_validez >= " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaDeSistema) & " )")

      dbcmdCommand = Database("DBCentral").NewCommand(sbSQL.ToString)

    Catch oEx As Exception
      If dbcmdCommand IsNot Nothing Then
        dbcmdCommand.Dispose()
        dbcmdCommand = Nothing
      End If
      'Save the error in the Log File
      SaveErrorInLogFile(oEx)
      'Throw OUR exception
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbcmdCommand

  End Function


  ''' <summary>
  ''' Records one signed element under its transformation, adding the audit columns and their values
  ''' when the database has them.
  ''' </summary>
  Public Function dbCmdInsertElementosFirmados( _
      ByVal iIdElementoFirmado As Integer, _
      ByVal iIdTransformacion As Integer, _
      ByVal oAuditValues() As Object) _
      As IDbCommand

    Dim dbcmdCommand As IDbCommand
    Dim sSqlAudit As String
    Dim sSqlValuesAudit As String
    Dim sbSQL As Text.StringBuilder

    Try
      ' Empty fragments keep the insert to its two fixed columns when no audit columns are
      ' present.
      sSqlAudit = ""
      sSqlValuesAudit = ""
      ' The column-name fragment and the values fragment come from two separate Audit calls.
      ' oAuditValues must be in the order of the columns that the first call returns.
      If Audit.IsAuditColumnsPresent() Then
        sSqlAudit = Audit.GetSqlInsertIntoStringForAuditColumns()
        sSqlValuesAudit = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
      End If
      sbSQL = New Text.StringBuilder(463)
      sbSQL.Append("INSERT INTO elementos_firmados ( id_elemento_firmado ")
      sbSQL.Append(", id_transformacion " & sSqlAudit)
      sbSQL.Append(") VALUES ( " & Database("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " , ")
      sbSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdTransformacion) & " " & sSqlValuesAudit & " ) ")

      dbcmdCommand = Database("DBCentral").NewCommand(sbSQL.ToString)
    Catch oEx As Exception
      If dbcmdCommand IsNot Nothing Then
        dbcmdCommand.Dispose()
        dbcmdCommand = Nothing
      End If
      'Save the error in the Log File
      SaveErrorInLogFile(oEx, iIdElementoFirmado, iIdTransformacion)
      'Throw OUR exception
      Throw New LogSavedException
    Finally
      sbSQL = Nothing
    End Try

    Return dbcmdCommand

  End Function


End Module
