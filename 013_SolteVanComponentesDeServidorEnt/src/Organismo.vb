' Holds the shared organism part of every organism-based entity. It has public ficha methods, plus
' Friend query text and Friend Shared save helpers that Banco, Colegio, Delegacion, OficinaBanco
' and Encargante build on. Insertar creates the entity and organism rows and then runs the
' caller's own commands, built from the new id, in the same Ejecutar call. Actualizar updates both
' base rows and appends the caller's ready-made commands. The parent link in
' datos_entidades_delegadas is rewritten whole whenever the ficha dataset includes EntidadPadre.
Option Strict On
Option Explicit On
Option Infer Off

Public Class Organismo : Inherits MarshalByRefObject

#Region "Campos"
    Private Const TIPO_ENTIDAD_PERSONA As Integer = 1

    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
    Private Const CAMPO_NOMBRE As String = "Nombre"
    Private Const CAMPO_ID_TIPO_ORGANISMO As String = "Id_Tipo_Organismo"
    Private Const CAMPO_ID_TIPO_ENTIDAD As String = "Id_Tipo_Entidad"
    Private Const CAMPO_NIF As String = "nif"
    Private Const CAMPO_OBSERVACIONES As String = "Observaciones"
    ''' <summary>
    ''' Public so that callers can build and read the EntidadPadre table under the same names.
    ''' </summary>
    Public Const CAMPO_ID_ENTIDAD_PADRE As String = "Id_Entidad_Padre"

    Public Const TABLA_ENTIDAD_PADRE As String = "EntidadPadre"
    Public Const TABLA_ENTIDADES_DELEGADAS As String = "EntidadDelegadas"
#End Region

#Region "Fichas de organismos"
    ''' <summary>
    ''' Other classes add columns after this text and then append FROM_ORGANISMO, so both rely on
    ''' the aliases e and o. FROM_ORGANISMO starts with a space so that it joins cleanly onto the
    ''' added columns. Because the join is INNER, an entity without an organism row is not returned.
    ''' </summary>
    Friend Const SELECT_ORGANISMO As String = "SELECT e.Id_Entidad, e.NIF AS Nif, e.Observaciones, o.Nombre, o.Id_Tipo_Organismo"
    Friend Const FROM_ORGANISMO As String = " FROM DATOS_ENTIDADES_Entidades e INNER JOIN DATOS_ENTIDADES_Organismos o ON o.Id_Entidad = e.Id_Entidad"

    ''' <summary>
    ''' The organism as its ficha shows it (first table), its parent entity (EntidadPadre) and the entities it
    ''' may be delegated to (EntidadesDelegadas).
    ''' </summary>
    Public Function GetOrganismo(ByVal iIdEntidad As Integer) As DataSet
        Dim dSet As New DataSet
        Dim dSetDelegadas As DataSet
        Try
            ' The organism's own row goes into a table named "Organismo".
            Leer(dSet, "Organismo", SELECT_ORGANISMO & FROM_ORGANISMO & " WHERE e.Id_Entidad = {0}", iIdEntidad)
            Leer(dSet, TABLA_ENTIDAD_PADRE, "SELECT id_entidad_padre AS Id_Entidad_Padre FROM datos_entidades_delegadas WHERE id_entidad = {0}", iIdEntidad)
            ' The delegated entities come from Entidad and are copied, because a DataTable can
            ' belong to only one DataSet.
            dSetDelegadas = New SolteVan.ComponentesDeServidor.Entidad().GetEntidadesDelegadasSinPadreEntidad(iIdEntidad)
            If dSetDelegadas.Tables.Contains("EntidadesDelegadas") Then
                dSet.Tables.Add(dSetDelegadas.Tables("EntidadesDelegadas").Copy())
            End If
            Return dSet
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>The organism's addresses, phones and mails (tables Domicilios, Telefonos and Mails).</summary>
    Public Function GetDomTelMails(ByVal iIdEntidad As Integer, ByVal iIdIdioma As Integer) As DataSet
        Dim dSet As New DataSet
        Dim oEntidad As New SolteVan.ComponentesDeServidor.Entidad
        ' All three calls fill the same dataset, each adding its own table.
        oEntidad.GetDomicilios(iIdEntidad, dSet, iIdIdioma)
        oEntidad.GetTelefonos(iIdEntidad, dSet, iIdIdioma)
        oEntidad.GetMails(iIdEntidad, dSet, iIdIdioma)
        Return dSet
    End Function

    ''' <summary>Registers the organism of the first table of dSet (and its parent, in EntidadPadre); returns its Id_Entidad.</summary>
    Public Function InsertOrganismo(ByVal dSet As DataSet, ByVal sUsuario As String) As Integer
        Dim iIdEntidad As Integer
        Try
            ' The organism row is created first, since the parent link needs its new id.
            iIdEntidad = Insertar(dSet.Tables(0).Rows(0), sUsuario)
            GuardarEntidadPadre(iIdEntidad, dSet)
            Return iIdEntidad
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, sUsuario)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>Saves the organism of the first table of dSet (and its parent, in EntidadPadre).</summary>
    Public Sub UpdateOrganismo(ByVal iIdEntidad As Integer, ByVal dSet As DataSet, ByVal sUsuario As String)
        Try
            ' The parent link is saved after the organism row, in a separate Ejecutar call.
            Actualizar(iIdEntidad, dSet.Tables(0).Rows(0), sUsuario)
            GuardarEntidadPadre(iIdEntidad, dSet)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, iIdEntidad)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>Deletes the organism; the code is Entidad.BorrarEntidad's (-2 encargante, -3 representante).</summary>
    Public Function BorrarOrganismo(ByVal iIdEntidad As Integer) As Integer
        ' The code Entidad returns is passed on unchanged.
        Return New SolteVan.ComponentesDeServidor.Entidad().BorrarOrganismo(iIdEntidad)
    End Function

    Private Sub GuardarEntidadPadre(ByVal iIdEntidad As Integer, ByVal dSet As DataSet)
        ' Without an EntidadPadre table the existing links are left alone. An empty table removes
        ' them all.
        If Not dSet.Tables.Contains(TABLA_ENTIDAD_PADRE) Then Return
        Dim dbCmds As New List(Of IDbCommand)
        ' All links are deleted first and then the current rows are inserted, so rows dropped on
        ' the form disappear from the database.
        dbCmds.Add(Comando("DELETE FROM datos_entidades_delegadas WHERE id_entidad = {0}", iIdEntidad))
        For Each dRow As DataRow In dSet.Tables(TABLA_ENTIDAD_PADRE).Rows
            ' RowState is tested first because reading a value from a Deleted row throws. Rows
            ' with a NULL parent are skipped.
            If dRow.RowState <> DataRowState.Deleted AndAlso Not IsDBNull(dRow(CAMPO_ID_ENTIDAD_PADRE)) Then
                dbCmds.Add(Comando("INSERT INTO datos_entidades_delegadas (id_entidad, id_entidad_padre) VALUES ({0}, {1})", iIdEntidad, dRow(CAMPO_ID_ENTIDAD_PADRE)))
            End If
        Next
        ' The delete and the inserts are passed together in one call.
        Ejecutar(dbCmds.ToArray())
    End Sub

    ''' <summary>
    ''' Registers an organism from a ficha's row (Nif, Observaciones, Nombre, Id_Tipo_Organismo), with the
    ''' commands of its own table (built from the new id) in the same transaction; returns the new Id_Entidad.
    ''' </summary>
    Friend Shared Function Insertar(ByVal dRow As DataRow, ByVal sUsuario As String, ByVal ParamArray fnComandos() As Func(Of Integer, IDbCommand)) As Integer
        Dim oEntidad As New SolteVan.ComponentesDeServidor.Entidad
        ' The id is taken before anything is written so that both the base rows and the callers'
        ' lambdas can use it.
        Dim iIdEntidad As Integer = oEntidad.GetNextIdEntidad()
        Dim dbCmds As New List(Of IDbCommand)
        ' The entity row is written through Entidad.InsertEntidad with type Organismo. Nif and
        ' Observaciones pass through Texto, so NULL becomes "".
        oEntidad.InsertEntidad(iIdEntidad, CInt(SolteVan.ComponentesDeServidor.Constantes.TiposEntidades.Organismo), Texto(dRow, CAMPO_NIF), sUsuario, Texto(dRow, CAMPO_OBSERVACIONES))
        dbCmds.Add(Comando("INSERT INTO DATOS_ENTIDADES_Organismos (Id_Entidad, Nombre, Id_Tipo_Organismo, Ultima_Modificacion_Usuario, Ultima_Modificacion_Fecha) " & _
                           "VALUES ({0}, {1}, {2}, {3}, {4})", iIdEntidad, dRow(CAMPO_NOMBRE), dRow(CAMPO_ID_TIPO_ORGANISMO), sUsuario, Now))
        ' Each function is called with the new id, in the order the caller passed them, and its
        ' command follows the organism insert.
        For Each fnComando As Func(Of Integer, IDbCommand) In fnComandos
            dbCmds.Add(fnComando(iIdEntidad))
        Next
        Ejecutar(dbCmds.ToArray())
        Return iIdEntidad
    End Function

    ''' <summary>Saves an organism's ficha row, with the commands of its own table in the same transaction.</summary>
    Friend Shared Sub Actualizar(ByVal iIdEntidad As Integer, ByVal dRow As DataRow, ByVal sUsuario As String, ByVal ParamArray dbCmdsPropios() As IDbCommand)
        Dim dbCmds As New List(Of IDbCommand)
        ' Unlike Insertar, the row values go to Comando as they are, NULLs included.
        dbCmds.Add(Comando("UPDATE DATOS_ENTIDADES_Entidades SET NIF = {0}, Observaciones = {1}, Ultima_Modificacion_Usuario = {2}, Ultima_Modificacion_Fecha = {3} WHERE Id_Entidad = {4}", _
                           dRow(CAMPO_NIF), dRow(CAMPO_OBSERVACIONES), sUsuario, Now, iIdEntidad))
        dbCmds.Add(Comando("UPDATE DATOS_ENTIDADES_Organismos SET Nombre = {0}, Id_Tipo_Organismo = {1}, Ultima_Modificacion_Usuario = {2}, Ultima_Modificacion_Fecha = {3} WHERE Id_Entidad = {4}", _
                           dRow(CAMPO_NOMBRE), dRow(CAMPO_ID_TIPO_ORGANISMO), sUsuario, Now, iIdEntidad))
        ' The caller's commands run after the two base updates, in the order given.
        dbCmds.AddRange(dbCmdsPropios)
        Ejecutar(dbCmds.ToArray())
    End Sub

    Private Shared Function Texto(ByVal dRow As DataRow, ByVal sColumna As String) As String
        ' NULL is turned into "" because InsertEntidad takes plain strings.
        If IsDBNull(dRow(sColumna)) Then Return ""
        Return CStr(dRow(sColumna))
    End Function
#End Region
End Class
