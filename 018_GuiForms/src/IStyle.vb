''' <summary>
''' Lets an implementing object apply a given WinStyle through ApplyStyle.
''' </summary>
Public Interface IStyle
    Sub ApplyStyle(ByVal oStyle As WinStyle)
End Interface
