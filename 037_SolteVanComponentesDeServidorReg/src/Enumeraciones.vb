Public Enum TiposArchivos As Integer
    Pdf = 0
End Enum

''' <summary>
''' Numbering starts at 1, so a default-initialized value of 0 matches no destination.
''' </summary>
Public Enum TiposDestinosArchivos As Integer
    Tortafen = 1
    Consorcio = 2
End Enum

Public Enum TiposEstadoVerificado As Integer
    Pendiente = 0
    Reservado = 1
    Revisado = 2
    Verificado = 3
End Enum

Public Enum TiposEstadosInformaticos As Integer
    Disponible = 0
    Consulta = 1
    Bloqueado = 2
    Corrupto = 3
    NoSubido = 4
    ' A file already visado or presented: 023's structure screen marks an uploaded file so and then
    ' neither signs nor replaces it (it tests the value 100).
    FicheroVisadoOPresentado = 100
End Enum

''' <summary>
''' Also starts at 1; 0 is not a valid structure type.
''' </summary>
Public Enum TiposEstructuras As Integer
    DirectorioBasico = 1
    Directorio = 2
    FicheroBasico = 3
    Fichero = 4
    Entrega = 5
    Archivo = 6
    ''' <summary>A link to another expediente (032 FormEstructuraDocumentalCompararVersiones shows it as a folder).</summary>
    EXPEDIENTE_ENLACE = 7
End Enum
