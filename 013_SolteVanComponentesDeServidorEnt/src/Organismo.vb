Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Two of these constants are public and shared with other code.
''' </summary>
Public Class Organismo : Inherits MarshalByRefObject

#Region "Campos"
    ''' <summary>
    ''' Must stay equal to the same constant in Persona, since both describe one entity type.
    ''' </summary>
    Private Const TIPO_ENTIDAD_PERSONA As Integer = 1

    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
    Private Const CAMPO_NOMBRE As String = "Nombre"
    Private Const CAMPO_ID_TIPO_ORGANISMO As String = "Id_Tipo_Organismo"
    Private Const CAMPO_ID_TIPO_ENTIDAD As String = "Id_Tipo_Entidad"
    ''' <summary>
    ''' Lowercase, unlike Persona's "Nif".
    ''' </summary>
    Private Const CAMPO_NIF As String = "nif"
    Private Const CAMPO_OBSERVACIONES As String = "Observaciones"
    Public Const CAMPO_ID_ENTIDAD_PADRE As String = "Id_Entidad_Padre"

    Public Const TABLA_ENTIDAD_PADRE As String = "EntidadPadre"
    Public Const TABLA_ENTIDADES_DELEGADAS As String = "EntidadDelegadas"
#End Region

End Class
