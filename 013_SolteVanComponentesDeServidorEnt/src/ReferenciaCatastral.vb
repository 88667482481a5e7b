''' <summary>
''' Contains only private constants for urban and rustic plot keys, a coordinate system name, and
''' two private enumerations; it has no methods.
''' </summary>
Public Class ReferenciaCatastral : Inherits MarshalByRefObject

#Region "Campos"
    Private Const CLAVE_FINCA_URBANA As String = "UR"
    Private Const CLAVE_FINCA_RUSTICA As String = "RU"
    Private Const SISTEMA_COORDENADAS As String = "EPSG:4326"
#End Region

#Region "Enumeraciones"
    Private Enum TiposFincas
        Urbana
        Rustica
    End Enum
    Private Enum eTipoDs
        Inmueble
        Coordenadas
        Lista
    End Enum
#End Region


End Class
