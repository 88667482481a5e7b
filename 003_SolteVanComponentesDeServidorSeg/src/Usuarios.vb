Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases

''' <summary>
''' The program's users (SEG_Usuarios on the server, Usuarios in TorneRa's file, as Consultas picks by
''' provider): registration, state, password, and the lookups the screens make. Written from its
''' callers over the queries of Consultas; the user tables reach the screens named SEG_Usuarios.
''' </summary>
Public Class Usuarios
    Inherits MarshalByRefObject

    Private Const TABLA_USUARIOS As String = "SEG_Usuarios"
    Private Const TABLA_DATOS_USUARIO As String = "Datos_Usuario"
    Private Const TABLA_USUARIO_DELEGACIONES As String = "Usuario_Delegaciones"

    ''' <summary>
    ''' Adds the user, on the server with its own delegation (-1 for none). True once stored.
    ''' </summary>
    Public Function NuevoUsuario(ByVal sUsuario As String, ByVal sPassword As String, ByVal iIdEntidad As Integer, ByVal bActivo As Boolean, _
                                 ByVal iCodigoDelegacion As Integer, ByVal sUsuarioModificacion As String) As Boolean
        Return Ejecuta(Consultas.dbCmdInsertUsuarios(sUsuario, sPassword, iIdEntidad, bActivo, iCodigoDelegacion, sUsuarioModificacion)) > 0
    End Function

    Public Function ExisteUsuarioByNombreUsuario(ByVal sUsuario As String) As Boolean
        Return CInt(Escalar(Consultas.dbCmdSelectUsuarioByNombre(sUsuario))) > 0
    End Function

    Public Function ExisteUsuarioByIdEntidad(ByVal iIdEntidad As Integer) As Boolean
        Return CInt(Escalar(Consultas.dbCmdSelectUsuarios(iIdEntidad))) > 0
    End Function

    ''' <summary>The name of the entity's user, or Nothing when it has none.</summary>
    Public Function GetUsuarioDeEntidad(ByVal iIdEntidad As Integer) As String
        Dim dbCmd As IDbCommand
        If Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
            dbCmd = Consultas.dbCmdSelectUsuarioFromIdEntidad(iIdEntidad)
        Else
            dbCmd = Consultas.dbCmdSelectUsuarioFromIdEntidadTorneRa(iIdEntidad)
        End If
        Dim dTable As DataTable = DameDataSet(dbCmd, TABLA_USUARIOS).Tables(TABLA_USUARIOS)
        If dTable.Rows.Count = 0 Then Return Nothing
        Return CStr(dTable.Rows(0)("Id_Nombre_Usuario")).Trim()
    End Function

    ''' <summary>The user's entity, 0 when there is no such user.</summary>
    Public Function IdEntidadFromNombreUsuario(ByVal sNombreUsuario As String) As Integer
        Dim oIdEntidad As Object = Escalar(Consultas.dbCmdSelectIdEntidadFromNombreUsuario(sNombreUsuario))
        If oIdEntidad Is Nothing OrElse IsDBNull(oIdEntidad) Then Return 0
        Return CInt(oIdEntidad)
    End Function

    ''' <summary>The entity with this NIF, -1 when none has it.</summary>
    Public Function IdEntidadFromNIF(ByVal sNIF As String) As Integer
        Dim dTable As DataTable = DameDataSet(Consultas.dbCmdSelectIdEntidadFromNIF(sNIF), "Entidades").Tables("Entidades")
        If dTable.Rows.Count = 0 Then Return -1
        Return CInt(dTable.Rows(0)("id_entidad"))
    End Function

    ''' <summary>Every user with its state ("1" active) and, on the server, its delegation's code.</summary>
    Public Function GetUsuarios() As DataSet
        Return DameDataSet(Consultas.dbCmdSelectUsuarios(), TABLA_USUARIOS)
    End Function

    Public Function GetUsuariosDelegacion(ByVal iIdDelegacion As Integer) As DataSet
        Return DameDataSet(Consultas.dbCmdSelectUsuariosDelegacion(iIdDelegacion), TABLA_USUARIOS)
    End Function

    ''' <summary>The active users with their entities.</summary>
    Public Function GetUsuariosEntidad() As DataSet
        Return DameDataSet(Consultas.dbCmdSelectUsuariosEntidad(), TABLA_USUARIOS)
    End Function

    ''' <summary>Activates (bActivo) or deactivates the user; True once stored.</summary>
    Public Function ActualizaEstadoUsuario(ByVal sUsuario As String, ByVal bActivo As Boolean, ByVal sUsuarioModificacion As String) As Boolean
        Return Ejecuta(Consultas.dbCmdUpdateEstadoUsuarios(sUsuario, bActivo, sUsuarioModificacion)) > 0
    End Function

    ''' <summary>Stores the user's new password hash; True once stored.</summary>
    Public Function ActualizaPasswordUsuario(ByVal sUsuario As String, ByVal sPassword As String, ByVal sUsuarioModificacion As String) As Boolean
        Return Ejecuta(Consultas.dbCmdUpdatePasswordUsuarios(sUsuario, sPassword, sUsuarioModificacion)) > 0
    End Function

    ''' <summary>
    ''' The user's entity (and on the server its delegation and code) in table Datos_Usuario, and on the
    ''' server the delegations it works for in Usuario_Delegaciones.
    ''' </summary>
    Public Function ObtenerDatosUsuario(ByVal sUsuario As String) As DataSet
        Dim dSet As DataSet = DameDataSet(Consultas.dbCmdSelectDatosUsuario(sUsuario), TABLA_DATOS_USUARIO)
        If Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
            Dim dSetDelegaciones As DataSet = DameDataSet(Consultas.dbCmdSelectDatosUsuarioDelegaciones(sUsuario), TABLA_USUARIO_DELEGACIONES)
            dSet.Tables.Add(dSetDelegaciones.Tables(TABLA_USUARIO_DELEGACIONES).Copy())
        End If
        Return dSet
    End Function

    ''' <summary>The user's permissions, as AdminSeguridad keeps them.</summary>
    Public Sub ActualizarPermisos(ByVal sUsuario As String, ByVal dSetPermisosActualizar As DataSet, ByVal dTablePermisosBorrar As DataTable, _
                                  ByVal iNumeroCambios As Integer, ByVal sUsuarioModificacion As String)
        Call New AdminSeguridad().ActualizarPermisos(sUsuario, dSetPermisosActualizar, dTablePermisosBorrar, iNumeroCambios, sUsuarioModificacion)
    End Sub

#Region "Privados"

    Private Function DameDataSet(ByVal dbCmd As IDbCommand, ByVal sTabla As String) As DataSet
        Dim dSet As New DataSet
        Try
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, sTabla)
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, dbCmd.CommandText)
            Throw New LogSavedException()
        Finally
            dbCmd.Dispose()
        End Try
    End Function

    Private Function Escalar(ByVal dbCmd As IDbCommand) As Object
        Try
            Return Database("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, dbCmd.CommandText)
            Throw New LogSavedException()
        Finally
            dbCmd.Dispose()
        End Try
    End Function

    Private Function Ejecuta(ByVal dbCmd As IDbCommand) As Integer
        Try
            Return Database("DBCentral").ExecuteQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, dbCmd.CommandText)
            Throw New LogSavedException()
        Finally
            dbCmd.Dispose()
        End Try
    End Function

#End Region

End Class
