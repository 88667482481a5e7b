' Holds process-wide state as Shared fields on several classes that have no methods: the connected
' user and its delegations, hardware token and certificate status, cached XML and document-state
' data, work settings and an image list. Any code in the program can read or overwrite these
' values at any time. Each field starts as Nothing, False or 0 until something assigns it.
Option Strict On
Option Explicit On 

Imports System.Collections
Imports System.Data
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml.Serialization
Imports Generic.Security.Cryping


Public Class EstadoDeUsuario
    Public Shared UsuarioConectado As String
    Public Shared UsuarioConectadoEsPropietario As Boolean
    Public Shared UsuarioConectadoEsArquitecto As Boolean
    Public Shared IdEntidadUsuario As String
    Public Shared CodigoDelegacion As Integer
    Public Shared DelegacionCodigo As String
    Public Shared UsuarioConectadoClave As String
    ''' <summary>
    ''' This is an untyped ArrayList, so each element needs an explicit cast under Option Strict.
    ''' Per the trailing comments, this list holds Integer codes and the next one holds String
    ''' codes.
    ''' </summary>
    Public Shared CodigoDelegacionesConPermisos As ArrayList 'int
    Public Shared DelegacionesCodigoConPermisos As ArrayList 'string
    Public Shared TokenIntroducido As Boolean
    Public Shared TokenIntroducidoAutorizado As Boolean
    Public Shared TokenNif As String
    Public Shared TokenIdEntidad As Integer
    Public Shared TokenCertificadoPropiedadesLeidas As Boolean
    Public Shared TokenCaducado As Integer
    Public Shared TokenPropietarioIntroducido As Boolean
    Public Shared TokenValidado As Boolean
    Public Shared XMLTiposEncargantes As String
    Public Shared XMLTipologias As String
    Public Shared IdiomaCacheado As Integer

    'Estados de los Documentos cacheados
    Public Shared EstadosDocumentos As DataSet
    'La fecha de ultima sincronizacion
    Public Shared FechaUltimaSincro As String
    Public Shared InstalacionFirma As String
    'Certificado Activo seleTok
    Public Shared CertificadoDigital As X509Certificate2

End Class

Public Class ValoresTrabajoUsuario

    Public Shared FechaTrabajoAltas As DateTime
    Public Shared TrabajosEnVentanaModal As Boolean

End Class

Public Class ValoresTareas
    Public Shared Activo As Boolean
End Class

Public Class ImagesLists
    Public Shared ImageListDocumentos As ImageList
End Class

Public Class EstadoDeToken
    Public Shared IdEntidadCertificadoTokenPinCacheado As Integer
    Public Shared CertificadoRegistradoEnWindows As Integer
    Public Shared Pass As String

End Class
