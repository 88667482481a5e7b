' The enumerations that the files of this part name and that no file declares: the members are those
' the callers use. Their values follow the server where it shows them (BorrarDocumento's refusal codes);
' elsewhere they are numbered in the order the callers use them, 0 for the member that means none.

''' <summary>
''' Refusal codes of Documento.BorrarDocumento / CompruebaSiPodemosBorrarDocumento (a negative result).
''' </summary>
Public Enum BorraDocumentoResult
    NoSePuedeEliminarPoseeHijos = -1
    NoSePuedeEliminarPoseeTramitaciones = -2
    NoSePuedeElimiarPoseeConjunto = -4
    NoSePuedeEliminarPoseeVisados = -6
    NoSePuedeEliminarDocumentoEnServidor = -7
    NoSePuedeEliminarHayTrabajosHijos = -9
End Enum

''' <summary>Document title types the document screens test Id_Tipo_Documento_Titulo against.</summary>
Public Enum TiposDocumentoTitulo
    ProyectoBasicoOEjecucion = 1
    CertificadoDeNoExistenciaSinEfecto = 2
    DireccionObras = 3
    CodigoTecnicoContratado = 4
    CertificadoParcialDeObra = 5
End Enum

''' <summary>Kinds of documentation folder (EstructuraIdDocumentacion of a structure node).</summary>
Public Enum TiposDocumentosDirectorio
    Ninguna = 0
    Carpeta = 1
    Memoria = 2
    Plano = 3
    Presupuesto = 4
    PAPELERA = 5
    ZonaTORTAFEN = 6
End Enum

''' <summary>Sign passed to the surface sums (Mc) of a document.</summary>
Public Enum Signo
    Negativo = -1
    Positivo = 1
End Enum

''' <summary>Id_Tipo_Superficie of the rows that only carry an increment computation.</summary>
Public Enum TipoDeSuperficie
    ComputoDeIncremento = 1
End Enum

''' <summary>What an export of the structure tree starts from; the values are the tree's node kinds (TipoNodo) that the export compares them with.</summary>
Public Enum TiposEstructura
    Expediente = 0
    Documento = 2
End Enum

''' <summary>Action of the manual-avisos screen opened from an expediente; NUEVO opens it with no document.</summary>
Public Enum EAccionesAvisosManuales
    NUEVO = 0
End Enum

''' <summary>Delegation filter of the paged searches; NOFILTER asks for every delegation.</summary>
Public Class sqlHelper
    Public Enum EstadoBaja
        NOFILTER = 0
    End Enum
End Class

''' <summary>
''' The two REVOCA partial-reform types the old calculation screen refuses for title 53; they follow the
''' reform types of DatosTecnicos.TiposReformasNuevoCalculo (6 to 10) in the same list.
''' </summary>
Public Enum TiposReformasRevoca
    REVOCA_ADAPTACION_LOCAL_POR_REFORMA_DEL_MISMO_AYTO = 11
    REVOCA_ADAPTACION_LOCAL_PARA_LEGALIZAR_REFORMA = 12
End Enum
