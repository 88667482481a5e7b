''' <summary>
''' Lists three display modes; Edit is zero, so it is the default value.
''' </summary>
Public Enum DisplayModes
    Edit
    View
    EditSelection
End Enum
