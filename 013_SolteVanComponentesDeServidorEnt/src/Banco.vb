' Bank records are kept on top of the shared organism data in Organismo. Reads take Organismo's
' SELECT_ORGANISMO and FROM_ORGANISMO and add joins to the bank and office tables. Writes go
' through Organismo.Insertar and Organismo.Actualizar, which take the bank's own command together
' with the organism commands. Offices are never deleted here; closing one only stamps its
' Fecha_Baja, and the office list filters on that column.
Option Strict On
Option Explicit On
Option Infer Off

Public Class Banco : Inherits MarshalByRefObject

#Region "Campos"
    Private Const TABLA_ENTIDADES As String = "Entidades"
    Private Const TABLA_ORGANISMOS As String = "Organismos"
    Private Const TABLA_BANCOS As String = "Bancos"
    Private Const TABLA_OFICINAS As String = "Oficinas"

    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
    Private Const CAMPO_ID_TIPO_ENTIDAD As String = "Id_Tipo_Entidad"
    Private Const CAMPO_NIF As String = "Nif"
    Private Const CAMPO_OBSERVACIONES As String = "Observaciones"
    Private Const CAMPO_NOMBRE As String = "Nombre"
    Private Const CAMPO_ID_TIPO_ORGANISMO As String = "Id_Tipo_Organismo"
    Private Const CAMPO_ID_BANCO As String = "Id_Entidad_Banco"
    Private Const CAMPO_NUMENTIDADBANCO As String = "Numero_Entidad"
#End Region

#Region "Ficha de banco"
    ''' <summary>The bank as its ficha shows it (table Bancos).</summary>
    Public Function GetBanco(ByVal iIdEntidad As Integer) As DataSet
        Dim dSet As New DataSet
        ' The LEFT JOIN still returns an organism that has no DATOS_ENTIDADES_Bancos row, with
        ' Numero_Entidad as NULL.
        Leer(dSet, "Bancos", Organismo.SELECT_ORGANISMO & ", b.Numero_Entidad" & Organismo.FROM_ORGANISMO & _
             " LEFT JOIN DATOS_ENTIDADES_Bancos b ON b.Id_Entidad_Banco = e.Id_Entidad WHERE e.Id_Entidad = {0}", iIdEntidad)
        Return dSet
    End Function

    ''' <summary>The bank's offices still open (table Oficinas).</summary>
    Public Function GetOficinasBanco(ByVal iIdEntidad As Integer) As DataSet
        Dim dSet As New DataSet
        ' The INNER JOIN plus the Fecha_Baja IS NULL test keep only offices linked to this bank
        ' that are still open, sorted by office number.
        Leer(dSet, "Oficinas", Organismo.SELECT_ORGANISMO & ", bo.Numero_Oficina" & Organismo.FROM_ORGANISMO & _
             " INNER JOIN DATOS_ENTIDADES_Bancos_Oficinas bo ON bo.Id_Entidad_Oficina = e.Id_Entidad WHERE bo.Id_Entidad_Banco = {0} AND bo.Fecha_Baja IS NULL ORDER BY bo.Numero_Oficina", iIdEntidad)
        Return dSet
    End Function

    ''' <summary>Registers the bank of the first table of dSet; returns its Id_Entidad.</summary>
    Public Function InsertBanco(ByVal dSet As DataSet, ByVal sUsuario As String) As Integer
        ' Only the first row of the first table is read, and it must carry Numero_Entidad as well
        ' as the organism columns.
        Dim dRow As DataRow = dSet.Tables(0).Rows(0)
        ' The bank insert is a lambda because the new Id_Entidad only exists inside Insertar,
        ' which calls it with that id.
        Return Organismo.Insertar(dRow, sUsuario, Function(iIdEntidad As Integer) Comando("INSERT INTO DATOS_ENTIDADES_Bancos (Id_Entidad_Banco, Numero_Entidad) VALUES ({0}, {1})", iIdEntidad, dRow(CAMPO_NUMENTIDADBANCO)))
    End Function

    ''' <summary>Saves the bank of the first table of dSet; True once saved.</summary>
    Public Function UpdateBanco(ByVal iIdEntidad As Integer, ByVal dSet As DataSet, ByVal sUsuario As String) As Boolean
        Dim dRow As DataRow = dSet.Tables(0).Rows(0)
        ' When the bank has no DATOS_ENTIDADES_Bancos row, this UPDATE matches nothing and
        ' Numero_Entidad is not stored. The function returns True whenever Actualizar returns
        ' without throwing.
        Organismo.Actualizar(iIdEntidad, dRow, sUsuario, Comando("UPDATE DATOS_ENTIDADES_Bancos SET Numero_Entidad = {0} WHERE Id_Entidad_Banco = {1}", dRow(CAMPO_NUMENTIDADBANCO), iIdEntidad))
        Return True
    End Function

    ''' <summary>Closes the office (its Fecha_Baja), which then leaves the bank's list.</summary>
    Public Sub EliminarOficinaLogicamente(ByVal iIdOficina As Integer, ByVal sUsuario As String)
        ' Both commands take Now separately, so the closing date and the audit date can differ by
        ' the time between the two calls.
        Ejecutar(Comando("UPDATE DATOS_ENTIDADES_Bancos_Oficinas SET Fecha_Baja = {0} WHERE Id_Entidad_Oficina = {1}", Now, iIdOficina), _
                 Comando("UPDATE DATOS_ENTIDADES_Entidades SET Ultima_Modificacion_Usuario = {0}, Ultima_Modificacion_Fecha = {1} WHERE Id_Entidad = {2}", sUsuario, Now, iIdOficina))
    End Sub
#End Region
End Class
