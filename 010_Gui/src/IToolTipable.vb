''' <summary>
''' Requires one String property, ResourceKeyForTooltip, that can be both read and written.
''' </summary>
Public Interface IToolTipable
    Property ResourceKeyForTooltip() As String
End Interface
