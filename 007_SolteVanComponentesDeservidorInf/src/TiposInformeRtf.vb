' Codes InformeRtf passes to its queries; no file declares them, so they are written from their callers.
' Every one but eGroup lands in the query's language parameter (id_idioma), and the reports are
' composed in Galician, so they carry its id, 2 (TiposIdiomas.Galego).

''' <summary>Language of the XSL template.</summary>
Public Enum eLanguage
    galego = 2
End Enum

''' <summary>Template group of the RTF reports (EGruposPlantillas.Informes).</summary>
Public Enum eGroup
    administration = 16
End Enum

Public Enum TipoPresentador
    COLEXIADO = 2
End Enum

Public Enum TipoDomicilio
    TRABAJO = 2
    LOCALIZACIONDOCUMENTO = 2
End Enum

Public Enum TipoFase
    FDESARROLLO = 2
End Enum
