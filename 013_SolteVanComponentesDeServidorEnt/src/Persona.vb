Imports Generic.Log
Imports Generic
Imports Generic.ServiceComponents
Imports Generic.Databases

''' <summary>
''' Remoted by reference. These column names must match the database.
''' </summary>
Public Class Persona : Inherits MarshalByRefObject

#Region "Campos"
    Private Const CAMPO_ID_ENTIDAD As String = "Id_Entidad"
    Private Const CAMPO_NIF As String = "Nif"
    Private Const CAMPO_OBSERVACIONES As String = "Observaciones"
    Private Const CAMPO_NOMBRE As String = "Nombre"

    Private Const CAMPO_APELLIDO1 As String = "Apellido1"
    Private Const CAMPO_APELLIDO2 As String = "Apellido2"
    Private Const CAMPO_NACIMIENTO As String = "Fecha_Nacimiento"
    Private Const CAMPO_SEXO As String = "Sexo"
    Private Const CAMPO_EMPLEADO As String = "EsEmpleado"
    Private Const CAMPO_ARQUITECTO As String = "EsArquitecto"
    Private Const CAMPO_ENCARGANTE As String = "EsEncargante"

    ''' <summary>
    ''' Must stay equal to Organismo's TIPO_ENTIDAD_PERSONA.
    ''' </summary>
    Private Const TIPO_ENTIDAD_PERSONA As Integer = 1
    Private Const ID_ESTADO_INCIDENCIA_CERRADA As Integer = 3

#End Region

#Region "Enumeraciones"
    ''' <summary>
    ''' Stored as a Byte. Members take values 0 to 3 in declaration order, so inserting or
    ''' reordering members changes the number each state maps to.
    ''' </summary>
    Public Enum TiposEstadosTareas As Byte
        NoComenzada
        Encurso
        Acabada
        Aplazada
    End Enum
#End Region
End Class
