''' <summary>
''' A document's EnvioCompleto value (the documents' envio_completo column): whether the document was sent
''' complete. TorneRa's document screen (023 FormDocumento) compares the document's value with it.
''' </summary>
Public Enum EnvioCompleto
    SinEnvio = 0
    CompletoConEnvio = 1
End Enum
