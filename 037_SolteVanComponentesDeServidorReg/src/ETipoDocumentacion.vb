''' <summary>
''' Kinds of documentation a document's technical data are read for. Only TITULOS is used (Documento.CamposCalculados); its value
''' is the one GetDocumentoSuperficies takes in that place.
''' </summary>
Public Enum ETipoDocumentacion
    TITULOS = 1
End Enum
