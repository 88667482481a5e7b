''' <summary>
''' Gives six named members fixed integer values: 0, then 2 through 6, skipping 1.
''' </summary>
Friend Enum BotonesDeBusquedaEnToolbar
    Sincronizacion = 0
    Expedientes = 2
    Documentos = 3
    Arquitectos = 4
    Encargante = 5
    OtrosTecnicos = 6
End Enum
