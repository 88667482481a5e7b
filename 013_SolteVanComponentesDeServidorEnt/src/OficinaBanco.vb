' Bank office records are built on Organismo's shared query text and save helpers. An office's
' link to its bank and its office number live in DATOS_ENTIDADES_Bancos_Oficinas. Inserting writes
' that row through Organismo.Insertar, and updating rewrites it through Organismo.Actualizar. An
' office is read only together with the bank it belongs to.
Option Strict On
Option Explicit On
Option Infer Off

Public Class OficinaBanco : Inherits MarshalByRefObject

#Region "Campos"
    Private Const TABLA_ENTIDADES As String = "Entidades"
    Private Const TABLA_ORGANISMOS As String = "Organismos"
    Private Const TABLA_OFICINABANCO As String = "OficinaBancos"

    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
    Private Const CAMPO_ID_TIPO_ENTIDAD As String = "Id_Tipo_Entidad"
    Private Const CAMPO_NIF As String = "Nif"
    Private Const CAMPO_OBSERVACIONES As String = "Observaciones"
    Private Const CAMPO_NOMBRE As String = "Nombre"
    Private Const CAMPO_ID_TIPO_ORGANISMO As String = "Id_Tipo_Organismo"
    Private Const CAMPO_ID_OficinaBanco As String = "Id_Entidad_OficinaBanco"
    Private Const CAMPO_NUMENTIDADOFICINABANCO As String = "Numero_Oficina"
#End Region

#Region "Ficha de oficina"
    ''' <summary>The office as its ficha shows it (table OficinaBancos).</summary>
    Public Function GetOficinaBanco(ByVal iIdEntidad As Integer, ByVal iIdBanco As Integer) As DataSet
        Dim dSet As New DataSet
        ' The INNER JOIN and the bank test return the office only when it belongs to iIdBanco.
        ' Closed offices are included, since Fecha_Baja is not checked here.
        Leer(dSet, TABLA_OFICINABANCO, Organismo.SELECT_ORGANISMO & ", bo.Id_Entidad_Banco, bo.Numero_Oficina" & Organismo.FROM_ORGANISMO & _
             " INNER JOIN DATOS_ENTIDADES_Bancos_Oficinas bo ON bo.Id_Entidad_Oficina = e.Id_Entidad WHERE e.Id_Entidad = {0} AND bo.Id_Entidad_Banco = {1}", iIdEntidad, iIdBanco)
        Return dSet
    End Function

    ''' <summary>The bank of the office, or -1.</summary>
    Public Function GetIdBancoFromIdOficina(ByVal iIdEntidad As Integer) As Integer
        Dim oIdBanco As Object = Escalar("SELECT Id_Entidad_Banco FROM DATOS_ENTIDADES_Bancos_Oficinas WHERE Id_Entidad_Oficina = {0}", iIdEntidad)
        ' Both an empty result and NULL give -1, so callers can test for -1 instead of handling
        ' NULL.
        If oIdBanco Is Nothing OrElse IsDBNull(oIdBanco) Then Return -1
        Return CInt(oIdBanco)
    End Function

    ''' <summary>Registers the office of the first table of dSet in the bank; returns its Id_Entidad.</summary>
    Public Function InsertOficinaBanco(ByVal dSet As DataSet, ByVal sUsuario As String, ByVal iIdBanco As Integer) As Integer
        Dim dRow As DataRow = dSet.Tables(0).Rows(0)
        ' The lambda receives the new Id_Entidad from Insertar and links it to iIdBanco with the
        ' row's Numero_Oficina.
        Return Organismo.Insertar(dRow, sUsuario, Function(iIdEntidad As Integer) Comando("INSERT INTO DATOS_ENTIDADES_Bancos_Oficinas (Id_Entidad_Oficina, Id_Entidad_Banco, Numero_Oficina) VALUES ({0}, {1}, {2})", iIdEntidad, iIdBanco, dRow(CAMPO_NUMENTIDADOFICINABANCO)))
    End Function

    ''' <summary>Saves the office of the first table of dSet; True once saved.</summary>
    Public Function UpdateOficinaBanco(ByVal iIdEntidad As Integer, ByVal iIdBanco As Integer, ByVal dSet As DataSet, ByVal sUsuario As String) As Boolean
        Dim dRow As DataRow = dSet.Tables(0).Rows(0)
        ' Passing another iIdBanco moves the office to that bank. An office without a link row
        ' gets nothing, since this is an UPDATE. The function returns True whenever Actualizar
        ' returns without throwing.
        Organismo.Actualizar(iIdEntidad, dRow, sUsuario, Comando("UPDATE DATOS_ENTIDADES_Bancos_Oficinas SET Id_Entidad_Banco = {0}, Numero_Oficina = {1} WHERE Id_Entidad_Oficina = {2}", iIdBanco, dRow(CAMPO_NUMENTIDADOFICINABANCO), iIdEntidad))
        Return True
    End Function
#End Region
End Class
