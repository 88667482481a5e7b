''' <summary>
''' Lists four control states; Empty is zero, so it is the default value.
''' </summary>
Public Enum ControlStates
    Empty
    Focused
    ContentOK
    ContentKO
End Enum
