' Delegation records are built on Organismo's shared query text and save helpers. A delegation has
' two extra rows: its code in DATOS_ENTIDADES_Colegios_Delegaciones and its link to a parent
' college in datos_entidades_delegadas. Inserting adds both rows together with the organism rows
' through Organismo.Insertar. Updating rewrites both rows through Organismo.Actualizar.
Option Strict On
Option Explicit On
Option Infer Off

Public Class Delegacion : Inherits MarshalByRefObject

#Region "Campos"
    Private Const TABLA_ENTIDADES As String = "Entidades"
    Private Const TABLA_ORGANISMOS As String = "Organismos"
    Private Const TABLA_DELEGACION As String = "Delegaciones"
    Private Const TABLA_CODIGO_DELEGACION As String = "Delegacion"

    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
    Private Const CAMPO_ID_TIPO_ENTIDAD As String = "Id_Tipo_Entidad"
    Private Const CAMPO_NIF As String = "Nif"
    Private Const CAMPO_OBSERVACIONES As String = "Observaciones"
    Private Const CAMPO_NOMBRE As String = "Nombre"
    Private Const CAMPO_ID_TIPO_ORGANISMO As String = "Id_Tipo_Organismo"
    Private Const CAMPO_ID_DELEGACION As String = "Id_Entidad_Delegacion"
    Private Const CAMPO_CODIGODELEGACION As String = "Codigo_Delegacion"
#End Region

#Region "Ficha de delegacion"
    ''' <summary>The delegation as its ficha shows it (table Delegaciones).</summary>
    Public Function GetDelegacion(ByVal iIdEntidad As Integer) As DataSet
        Dim dSet As New DataSet
        ' The LEFT JOIN returns the delegation even without a code row, with Codigo_Delegacion as
        ' NULL.
        Leer(dSet, TABLA_DELEGACION, Organismo.SELECT_ORGANISMO & ", cd.Codigo_Delegacion" & Organismo.FROM_ORGANISMO & _
             " LEFT JOIN DATOS_ENTIDADES_Colegios_Delegaciones cd ON cd.Id_Entidad_Delegacion = e.Id_Entidad WHERE e.Id_Entidad = {0}", iIdEntidad)
        Return dSet
    End Function

    ''' <summary>Registers the delegation of the first table of dSet in the college; returns its Id_Entidad.</summary>
    Public Function InsertDelegacion(ByVal dSet As DataSet, ByVal sUsuario As String, ByVal iIdColegio As Integer) As Integer
        ' Only the first row of the first table is used; it must have Codigo_Delegacion besides
        ' the organism columns.
        Dim dRow As DataRow = dSet.Tables(0).Rows(0)
        ' Each lambda gets the Id_Entidad that Insertar creates. The first adds the code row, the
        ' second ties the delegation to the college iIdColegio.
        Return Organismo.Insertar(dRow, sUsuario, _
                                  Function(iIdEntidad As Integer) Comando("INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion) VALUES ({0}, {1})", iIdEntidad, dRow(CAMPO_CODIGODELEGACION)), _
                                  Function(iIdEntidad As Integer) Comando("INSERT INTO datos_entidades_delegadas (id_entidad, id_entidad_padre) VALUES ({0}, {1})", iIdEntidad, iIdColegio))
    End Function

    ''' <summary>Saves the delegation of the first table of dSet; True once saved.</summary>
    Public Function UpdateDelegacion(ByVal iIdEntidad As Integer, ByVal iIdColegio As Integer, ByVal dSet As DataSet, ByVal sUsuario As String) As Boolean
        Dim dRow As DataRow = dSet.Tables(0).Rows(0)
        ' Both are UPDATE statements, so a delegation missing its code row or its parent link
        ' stays without it. Passing another iIdColegio moves the delegation to that college.
        Organismo.Actualizar(iIdEntidad, dRow, sUsuario, _
                             Comando("UPDATE DATOS_ENTIDADES_Colegios_Delegaciones SET Codigo_Delegacion = {0} WHERE Id_Entidad_Delegacion = {1}", dRow(CAMPO_CODIGODELEGACION), iIdEntidad), _
                             Comando("UPDATE datos_entidades_delegadas SET id_entidad_padre = {0} WHERE id_entidad = {1}", iIdColegio, iIdEntidad))
        ' True comes back whenever Actualizar returns without throwing.
        Return True
    End Function

    ''' <summary>The code of the delegation iIdEntidad (the digital delegation TorneRa works in); Nothing when it has none.</summary>
    Public Function GetCodigoDelegacion(ByVal iIdEntidad As Integer) As String
        ' Both an empty result (Nothing) and a NULL column (DBNull) are treated as having no code.
        Dim oCodigo As Object = Escalar("SELECT Codigo_Delegacion FROM DATOS_ENTIDADES_Colegios_Delegaciones WHERE Id_Entidad_Delegacion = {0}", iIdEntidad)
        If oCodigo Is Nothing OrElse oCodigo Is DBNull.Value Then Return Nothing
        Return oCodigo.ToString()
    End Function
#End Region
End Class
