' College records are built on Organismo's shared queries and save helpers. A college's code lives
' in datos_entidades_colegios. Its delegations are entities that point to it as parent in
' datos_entidades_delegadas. A college is saved through Organismo.Insertar or
' Organismo.Actualizar, which take the code command together with the organism commands.
Option Strict On
Option Explicit On
Option Infer Off

Public Class Colegio : Inherits MarshalByRefObject

#Region "Campos"
    Private Const TABLA_ENTIDADES As String = "Entidades"
    Private Const TABLA_ORGANISMOS As String = "Organismos"
    Private Const TABLA_COLEGIO As String = "Colegio"
    Private Const TABLA_DELEGACIONES As String = "Delegaciones"

    Private Const CAMPO_CODIGOCOLEGIO As String = "Codigo_Colegio"
    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
#End Region

#Region "Ficha de colegio"
    ''' <summary>The college as its ficha shows it (table Colegio).</summary>
    Public Function GetColegio(ByVal iIdEntidad As Integer) As DataSet
        Dim dSet As New DataSet
        ' The LEFT JOIN keeps colleges with no code row; their Codigo_Colegio comes back as NULL.
        Leer(dSet, TABLA_COLEGIO, Organismo.SELECT_ORGANISMO & ", c.codigo_colegio AS Codigo_Colegio" & Organismo.FROM_ORGANISMO & _
             " LEFT JOIN datos_entidades_colegios c ON c.id_entidad_colegio = e.Id_Entidad WHERE e.Id_Entidad = {0}", iIdEntidad)
        Return dSet
    End Function

    ''' <summary>The college's delegations (table Delegaciones).</summary>
    Public Function GetDelegacionesColegio(ByVal iIdEntidad As Integer) As DataSet
        Dim dSet As New DataSet
        ' Delegations are found through their parent link (INNER JOIN). The code join is a LEFT
        ' JOIN, so a delegation without a code is still listed. Rows are sorted by organism name.
        Leer(dSet, TABLA_DELEGACIONES, Organismo.SELECT_ORGANISMO & ", cd.Codigo_Delegacion" & Organismo.FROM_ORGANISMO & _
             " INNER JOIN datos_entidades_delegadas d ON d.id_entidad = e.Id_Entidad LEFT JOIN DATOS_ENTIDADES_Colegios_Delegaciones cd ON cd.Id_Entidad_Delegacion = e.Id_Entidad" & _
             " WHERE d.id_entidad_padre = {0} ORDER BY o.Nombre", iIdEntidad)
        Return dSet
    End Function

    ''' <summary>Registers the college of the first table of dSet; returns its Id_Entidad.</summary>
    Public Function InsertColegio(ByVal dSet As DataSet, ByVal sUsuario As String) As Integer
        Dim dRow As DataRow = dSet.Tables(0).Rows(0)
        ' The lambda receives the new Id_Entidad from Insertar, the only place where that id is
        ' known.
        Return Organismo.Insertar(dRow, sUsuario, Function(iIdEntidad As Integer) Comando("INSERT INTO datos_entidades_colegios (id_entidad_colegio, codigo_colegio) VALUES ({0}, {1})", iIdEntidad, dRow(CAMPO_CODIGOCOLEGIO)))
    End Function

    ''' <summary>Saves the college of the first table of dSet; True once saved.</summary>
    Public Function UpdateColegio(ByVal iIdEntidad As Integer, ByVal dSet As DataSet, ByVal sUsuario As String) As Boolean
        Dim dRow As DataRow = dSet.Tables(0).Rows(0)
        ' The code is deleted and then inserted rather than updated, so a college that had no code
        ' row gets one. The delete must come first, or the insert would leave two rows for the
        ' college.
        Organismo.Actualizar(iIdEntidad, dRow, sUsuario, _
                             Comando("DELETE FROM datos_entidades_colegios WHERE id_entidad_colegio = {0}", iIdEntidad), _
                             Comando("INSERT INTO datos_entidades_colegios (id_entidad_colegio, codigo_colegio) VALUES ({0}, {1})", iIdEntidad, dRow(CAMPO_CODIGOCOLEGIO)))
        Return True
    End Function
#End Region
End Class
