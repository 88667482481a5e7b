' Two immutable, serializable carriers of report inputs: one for a PDF report, with a DataSet
' beside its texts, and one for an Excel report, with per-sheet macro and visibility arrays plus a
' final macro. Each constructor copies its arguments straight into ReadOnly fields, so an object
' cannot change once built. Because of the Serializable attribute, any field added must be of a
' serializable type, or serializing the object fails.
Namespace Generic.Reports

    ''' <summary>What the client needs to build a PDF report: the data, its template and where to leave it.</summary>
    <Serializable()> _
    Public Class PdfReportData

        Private ReadOnly m_asData() As String
        Private ReadOnly m_dSetDatos As DataSet
        Private ReadOnly m_iArchivarConCVE As Integer
        Private ReadOnly m_sNombreInforme As String
        Private ReadOnly m_sPlantilla As String
        Private ReadOnly m_sDirectorioDestino As String

        Public Sub New(ByVal asData() As String, ByVal dSetDatos As DataSet, ByVal iArchivarConCVE As Integer, _
                       ByVal sNombreInforme As String, ByVal sPlantilla As String, ByVal sDirectorioDestino As String)
            ' The array and the DataSet are kept as references, not copied, so later changes by
            ' the caller show here; no argument is checked and Nothing is kept as given.
            m_asData = asData
            m_dSetDatos = dSetDatos
            m_iArchivarConCVE = iArchivarConCVE
            m_sNombreInforme = sNombreInforme
            m_sPlantilla = sPlantilla
            m_sDirectorioDestino = sDirectorioDestino
        End Sub

    End Class

    ''' <summary>What the client needs to build an Excel report: one text and macro per sheet, the template and where to leave it.</summary>
    <Serializable()> _
    Public Class ExcelReportData

        Private ReadOnly m_asData() As String
        Private ReadOnly m_asMacros() As String
        Private ReadOnly m_asVisibilidad() As String
        Private ReadOnly m_iArchivarConCVE As Integer
        Private ReadOnly m_sNombreInforme As String
        Private ReadOnly m_sPlantilla As String
        Private ReadOnly m_sDirectorioDestino As String
        Private ReadOnly m_sMacroFinal As String

        Public Sub New(ByVal asData() As String, ByVal asMacros() As String, ByVal asVisibilidad() As String, _
                       ByVal iArchivarConCVE As Integer, ByVal sNombreInforme As String, ByVal sPlantilla As String, _
                       ByVal sDirectorioDestino As String, ByVal sMacroFinal As String)
            ' Nothing checks that the data, macro and visibility arrays have the same length.
            m_asData = asData
            m_asMacros = asMacros
            m_asVisibilidad = asVisibilidad
            m_iArchivarConCVE = iArchivarConCVE
            m_sNombreInforme = sNombreInforme
            m_sPlantilla = sPlantilla
            m_sDirectorioDestino = sDirectorioDestino
            m_sMacroFinal = sMacroFinal
        End Sub

    End Class

End Namespace
