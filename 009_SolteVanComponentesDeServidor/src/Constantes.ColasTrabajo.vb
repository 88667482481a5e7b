''' <summary>
''' The enumerations the client's work queues (SolteVan.EvlaRex.ColasTrabajo) compare with the rows
''' they read; the rest of the module is in Constantes.vb.
''' </summary>
Partial Public Module Constantes

    ''' <summary>Whether Navision accepted a withdrawn document's charge (a Byte in the table).</summary>
    Public Enum AceptadoSatisfecho
        SinDefinir = 0
        Aceptado = 1
    End Enum

    ''' <summary>The kinds of a CFO document in the visado management grid.</summary>
    Public Enum TiposDocumento
        CFOMadre = 1
        CFORevRetenida = 2
        CFOVisado = 3
    End Enum

    ''' <summary>Document titles (Id_Titulo_Documento) the visado management treats apart.</summary>
    Public Enum TitulosDocumentos
        CertificadoFinObra = 2
    End Enum

End Module
