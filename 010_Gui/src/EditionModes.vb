''' <summary>
''' Lists three edition modes; Mandatory is zero, so it is the default value.
''' </summary>
Public Enum EditionModes
    Mandatory
    NotMandatory
    None
End Enum
