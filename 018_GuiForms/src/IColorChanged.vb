''' <summary>
''' Lets an implementing object reapply its colors when ChangeColor is called.
''' </summary>
Public Interface IColorChanged
    Sub ChangeColor()
End Interface
