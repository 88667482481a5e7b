' The font styles that the PDF builders (PdfManager and its page events) pass to their GetFuente
' functions and to FontFactory.GetFont. The files name them in several ways; every name is an iText
' style number: 0 normal, 1 bold, 2 italic, 3 bold italic, 4 underline (GetFuente draws the bold
' ones with the bold font file).

''' <summary>The iText font styles.</summary>
Friend Enum eFont
    Normal = 0
    Bold = 1
    Italic = 2
    BoldItalic = 3
    Underline = 4
End Enum

''' <summary>Normal or bold text of the certificates.</summary>
Friend Enum fuente
    normal = eFont.Normal
    negrita = eFont.Bold
End Enum

''' <summary>Normal or bold text of the documentation list.</summary>
Friend Enum TipoLetra
    Arial_Normal = eFont.Normal
    Arial_Bold = eFont.Bold
End Enum

''' <summary>Normal or bold text of the registry certificate.</summary>
Friend Enum eFuentes
    Helvetica = eFont.Normal
    Helvetica_Bold = eFont.Bold
End Enum

''' <summary>The values (helvetica, normal) and the labels (courier, bold) of the data tables.</summary>
Friend Enum tipoFuente
    helvetica = eFont.Normal
    courier = eFont.Bold
End Enum

''' <summary>The tables and columns the certificate builders read their data sets by.</summary>
Friend Module PdfManagerTablas
    ''' <summary>The reviewer of the document (Consultas.dbCmdDatosVisadorDocumento, dbCmdDatosVisador).</summary>
    Friend Const cTblDatosVisador As String = "DatosVisador"
    Friend Const cFld_IdEntidad As String = "ID_Entidad"
    Friend Const cFld_NombreVisador As String = "nombre_visador"
    Friend Const cFld_Activa As String = "Activa"
    ''' <summary>The work types of the other-works group (Consultas.dbCmdSelectTiposTrabajosDeGrupo).</summary>
    Friend Const cTblOtrosTrabajos As String = "OtrosTrabajos"
End Module
