''' <summary>
''' The eight members take the values 0 to 7 in declaration order: five comparisons come first,
''' followed by three text matches.
''' </summary>
Public Enum OperadoresFiltros
    IgualA
    MayorQue
    MenorQue
    MayorOIgualQue
    MenorOIgualQue
    ComienceCon
    ContengaA
    TermineEn
End Enum
