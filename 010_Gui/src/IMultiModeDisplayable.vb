''' <summary>
''' Requires one method, ChangeDisplayMode, that takes a DisplayModes value as its parameter.
''' </summary>
Public Interface IMultiModeDisplayable
    Sub ChangeDisplayMode(ByVal iMode As DisplayModes)
End Interface
