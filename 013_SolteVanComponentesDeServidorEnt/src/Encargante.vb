Imports Generic.Log
Imports Generic.Databases
Imports Generic.Databases.Transactions
Imports Generic
Imports Generic.ServiceComponents

''' <summary>
''' These constants are public, so other code depends on their values. Changing a value renames
''' the table or column that consumers look up.
''' </summary>
Public Class Encargante : Inherits MarshalByRefObject

#Region "Constantes"

    Public Const TABLA_DATOS_BASICOS As String = "DatosBasicos"
    Public Const TABLA_DATOS_PORCENTAJE As String = "DatosPorcentaje"
    Public Const TABLA_DATOS_DIRECCION As String = "DatosDireccion"
    Public Const TABLA_DATOS_TELEFONO As String = "DatosTelefono"
    Public Const TABLA_DATOS_EMAIL As String = "DatosEmail"
    Public Const TABLA_EXPEDIENTES_EN_CONCELLO As String = "Expedientes_En_Concello"
    Public Const TABLA_REPRESENTANTE As String = "Representante"
    Public Const TABLA_DIRECCIONES_EXPEDIENTE As String = "Direcciones"
    ''' <summary>
    ''' Spelled differently from Organismo.TABLA_ENTIDADES_DELEGADAS ("EntidadDelegadas"), so
    ''' the two constants name different tables.
    ''' </summary>
    Public Const TABLA_DATOS_ENTIDADES_DELEGADAS As String = "EntidadesDelegadas"
    ''' <summary>
    ''' Same value as Organismo.TABLA_ENTIDAD_PADRE. Keep the two in step.
    ''' </summary>
    Public Const TABLA_DATOS_ENTIDAD_PADRE As String = "EntidadPadre"
    Public Const TABLA_PROFESIONALES As String = "DatosProfesionales"
    Public Const TABLA_ENCARGANTES_EXPEDIENTE As String = "Encargantes"


    ''' <summary>
    ''' Casing differs from the Id_Entidad used in Persona and Organismo. Any case-sensitive
    ''' comparison will treat them as different names.
    ''' </summary>
    Public Const ID_ENTIDAD As String = "Id_entidad"
    Public Const ID_TIPO_PROFESIONAL As String = "Id_Tipo_Profesional"
    Public Const NUM_COLEGIADO As String = "Id_Colegiado"
    Public Const ID_TIPO_ENTIDAD As String = "Id_tipo_entidad"
    Public Const ID_TIPO_ORGANISMO As String = "Id_tipo_organismo"
    Public Const NIF As String = "nif"
    Public Const NOMBRE As String = "nombre"
    Public Const APELLIDO1 As String = "apellido1"
    Public Const APELLIDO2 As String = "apellido2"
    Public Const FECHA_NACIMIENTO As String = "fecha_nacimiento"
    Public Const OBSERVACIONES As String = "observaciones"
    Public Const SEXO As String = "sexo"
    Public Const ES_ARQUITECTO As String = "esArquitecto"
    Public Const ES_EMPLEADO As String = "esEmpleado"
    Public Const ES_ENCARGANTE As String = "esEncargante"
    Public Const ID_ENTIDAD_PADRE As String = "Id_entidad_Padre"
    Public Const PORCENTAJE As String = "porcentaje"
    Public Const PORCENTAJE_EQUITATIVO As String = "porcentajeEquitativo"

    Public Const ID_DOMICILIO As String = "id_domicilio"
    Public Const ID_TIPO_DOMICILIO As String = "id_tipo_domicilio"
    Public Const CALLE As String = "calle"
    Public Const NUMERO As String = "numero"
    Public Const PISO As String = "piso"
    Public Const CODIGO_POSTAL As String = "codigopostal"
    Public Const MUNICIPIO As String = "municipio"

    Public Const ID_TELEFONO As String = "id_telefono"
    Public Const ID_TIPO_TELEFONO As String = "id_tipo_telefono"
    Public Const TELEFONO As String = "telefono"

    Public Const ID_MAIL As String = "id_mail"
    Public Const ID_TIPO_MAIL As String = "id_tipo_mail"
    Public Const MAIL As String = "mail"

    Public Const FIRMA As String = "Firma"

    Public Const ES_REPRESENTANTE As String = "EsRepresentante"
    ''' <summary>
    ''' The stored name is shorter than the constant's name. Code uses the value, not the
    ''' identifier.
    ''' </summary>
    Public Const ID_ENCARGANTE_EXISTENTE_EN_DOCUMENTO_A_REPRESENTAR As String = "id_Encargante_Existente_En_Documento"

    ''' <summary>
    ''' This is a numeric value, not a field name. Changing it changes the value every consumer
    ''' receives.
    ''' </summary>
    Public Const ID_LOCALIDAD_PREDEFINIDA As Integer = 50000
#End Region

End Class
