Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Remoted by reference. The names below must match the database, and two of them differ only
''' slightly.
''' </summary>
Public Class Delegacion : Inherits MarshalByRefObject

#Region "Campos"
    Private Const TABLA_ENTIDADES As String = "Entidades"
    Private Const TABLA_ORGANISMOS As String = "Organismos"
    ''' <summary>
    ''' Plural table name. TABLA_CODIGO_DELEGACION uses the singular, and the two are not
    ''' interchangeable.
    ''' </summary>
    Private Const TABLA_DELEGACION As String = "Delegaciones"
    Private Const TABLA_CODIGO_DELEGACION As String = "Delegacion"

    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
    Private Const CAMPO_ID_TIPO_ENTIDAD As String = "Id_Tipo_Entidad"
    Private Const CAMPO_NIF As String = "Nif"
    Private Const CAMPO_OBSERVACIONES As String = "Observaciones"
    Private Const CAMPO_NOMBRE As String = "Nombre"
    Private Const CAMPO_ID_TIPO_ORGANISMO As String = "Id_Tipo_Organismo"
    ''' <summary>
    ''' Key column for a delegation, separate from the generic Id_Entidad.
    ''' </summary>
    Private Const CAMPO_ID_DELEGACION As String = "Id_Entidad_Delegacion"
    Private Const CAMPO_CODIGODELEGACION As String = "Codigo_Delegacion"
#End Region

End Class
