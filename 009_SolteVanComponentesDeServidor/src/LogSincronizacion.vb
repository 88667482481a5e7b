' Writes entries into the LogSincronizacion table of the "DBCentral" database. The public
' InsertarLog overloads build a message whose shape depends on the calling class name. The private
' helper then turns the message, user, current time and optional data value into an INSERT
' command, which is executed. The shorter overload passes "-1" as the data value, which the helper
' stores as a null Datos column. Exceptions are written with SaveErrorInLogFile instead of
' reaching the caller.
Option Explicit On
Option Strict On

Imports System.Text
Imports System.Data

Imports Generic.Log.Server.LogServer
Imports Generic.Databases

Public Class LogSincronizacion

    Private Const MENSAJE_ENVIAR_RECIBIR_SERVIDOR As String = "Clase: {0}; Método: {1}; Acción: {2}"
    Private Const MENSAJE_REMOTE_FILE_SERVER As String = "Clase: {0}; Método: {1}; Fichero:{2}"

    Private Const ENVIAR_RECIBIR_SERVIDOR As String = "EnviarRecibirServidor"
    Private Const REMOTE_FILE_SERVER As String = "RemoteFileServer"

#Region "Operaciones"

    Public Overloads Shared Sub InsertarLog(ByVal iIdEntidad As Integer, ByVal sUsuario As String, ByVal sClase As String, ByVal sMetodo As String, ByVal sVariable As String, ByVal sDato As String)
        Try
            Dim sMensajeLog As String = String.Empty
            ' Only the two known class names and an empty string produce a message; any other
            ' sClase leaves sMensajeLog empty, and that empty description is still inserted.
            If sClase.Equals(ENVIAR_RECIBIR_SERVIDOR) Then
                sMensajeLog = String.Format(MENSAJE_ENVIAR_RECIBIR_SERVIDOR, sClase, sMetodo, sVariable)
            ElseIf sClase.Equals(REMOTE_FILE_SERVER) Then
                sMensajeLog = String.Format(MENSAJE_REMOTE_FILE_SERVER, sClase, sMetodo, sVariable)
            ElseIf sClase.Equals("") Then
                ' For example, sMetodo "Inicio" and sVariable "ok" give "Inicio ok".
                sMensajeLog = sMetodo & " " & sVariable
            End If
            Dim dbCmd As IDbCommand = m_dbCmdInsertLog(iIdEntidad, sMensajeLog, sUsuario, sDato)
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As Exception
            SaveErrorInLogFile(ex, ex.Message)
        End Try

    End Sub

    Public Overloads Shared Sub InsertarLog(ByVal iIdEntidad As Integer, ByVal sUsuario As String, ByVal sClase As String, ByVal sMetodo As String, ByVal sVariable As String)
        Try
            ' CStr(-1) yields "-1", the sentinel value that the helper turns into a null Datos
            ' value.
            InsertarLog(iIdEntidad, sUsuario, sClase, sMetodo, sVariable, CStr(-1))
        Catch ex As Exception
            SaveErrorInLogFile(ex, ex.Message)
        End Try
    End Sub

#End Region

#Region "Métodos privados"

    '''' <summary>
    '''' MEtodo que crea el IDbCommand para insertar un registro en la Tabla LogSincronizacion
    '''' </summary>
    '''' <param name="iIdEntidad">Identificador de la entidad</param>
    '''' <param name="sMensaje">Mensaje del log</param>
    '''' <param name="sUsuario">Usuario</param>
    '''' <returns>Un IDbCommand</returns>
    Private Shared Function m_dbCmdInsertLog(ByVal iIdEntidad As Integer, ByVal sMensaje As String, ByVal sUsuario As String, ByVal sDato As String) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sSql As New StringBuilder()

        Try

            sSql.Append("INSERT INTO LogSincronizacion ( id_entidad, descripcion, ultima_modificacion_fecha, ultima_modificacion_usuario, Datos) ")
            sSql.Append("VALUES ( ")
            sSql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " , ")
            sSql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sMensaje) & " , ")
            ' The timestamp comes from the local clock at the moment the command is built.
            sSql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " , ")
            sSql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " , ")

            ' sDato must be numeric text, because CDbl throws otherwise and the caller's Catch
            ' logs it. For example, "12.5" is stored as a number, while "-1" stores null.
            If CDbl(sDato) <> -1 Then
                sSql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(sDato)) & ")")
            Else
                sSql.Append(Database.Item("DBCentral").QueryLiteral.FromString(CType(Nothing, String)) & ")")
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(sSql.ToString())

        Catch ex As Exception
            Throw (ex)
        End Try
        Return dbCmd

    End Function
#End Region

End Class
