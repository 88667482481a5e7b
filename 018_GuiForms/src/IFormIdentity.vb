''' <summary>
''' Identifies an open form: FormId tells two instances apart (the MDI selects the tab of a form
''' already open by it) and FormTitle is the caption shown in the window lists.
''' </summary>
Public Interface IFormIdentity
    Property FormId() As String
    ReadOnly Property FormTitle() As String
End Interface
