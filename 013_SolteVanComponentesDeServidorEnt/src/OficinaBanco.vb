Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Remoted by reference. These names must match the database schema.
''' </summary>
Public Class OficinaBanco : Inherits MarshalByRefObject

#Region "Campos"
    Private Const TABLA_ENTIDADES As String = "Entidades"
    Private Const TABLA_ORGANISMOS As String = "Organismos"
    ''' <summary>
    ''' The table is named OficinaBancos, not Oficinas; Banco holds the separate Oficinas name.
    ''' </summary>
    Private Const TABLA_OFICINABANCO As String = "OficinaBancos"

    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
    Private Const CAMPO_ID_TIPO_ENTIDAD As String = "Id_Tipo_Entidad"
    Private Const CAMPO_NIF As String = "Nif"
    Private Const CAMPO_OBSERVACIONES As String = "Observaciones"
    Private Const CAMPO_NOMBRE As String = "Nombre"
    Private Const CAMPO_ID_TIPO_ORGANISMO As String = "Id_Tipo_Organismo"
    Private Const CAMPO_ID_OficinaBanco As String = "Id_Entidad_OficinaBanco"
    ''' <summary>
    ''' Branch number column, distinct from the Id_Entidad_OficinaBanco key.
    ''' </summary>
    Private Const CAMPO_NUMENTIDADOFICINABANCO As String = "Numero_Oficina"
#End Region

End Class
