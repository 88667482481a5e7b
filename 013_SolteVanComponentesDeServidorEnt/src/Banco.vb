Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Inheriting MarshalByRefObject lets .NET Remoting clients use instances through a proxy
''' instead of a copy. The names below must match the database's table and column names exactly.
''' </summary>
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
    ''' <summary>
    ''' Bank number column, separate from the Id_Entidad_Banco key above.
    ''' </summary>
    Private Const CAMPO_NUMENTIDADBANCO As String = "Numero_Entidad"
#End Region

End Class
