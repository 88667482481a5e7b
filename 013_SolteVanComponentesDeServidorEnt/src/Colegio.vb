Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Remoted by reference like the other entity classes. These names must match the database
''' schema.
''' </summary>
Public Class Colegio : Inherits MarshalByRefObject

#Region "Campos"
    Private Const TABLA_ENTIDADES As String = "Entidades"
    Private Const TABLA_ORGANISMOS As String = "Organismos"
    ''' <summary>
    ''' Singular table name, unlike the plural Delegaciones.
    ''' </summary>
    Private Const TABLA_COLEGIO As String = "Colegio"
    Private Const TABLA_DELEGACIONES As String = "Delegaciones"

    Private Const CAMPO_CODIGOCOLEGIO As String = "Codigo_Colegio"
    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
#End Region

End Class
