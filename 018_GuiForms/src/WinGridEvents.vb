''' <summary>
''' Handler signatures that take a sender plus WinGridQueryFormatGridEventArgs or
''' WinGridQueryFilterStringEventArgs respectively.
''' </summary>
Public Delegate Sub WinGridQueryFormatGridEventHandler(ByVal sender As Object, ByVal e As WinGridQueryFormatGridEventArgs)

Public Delegate Sub WinGridQueryFilterStringEventHandler(ByVal sender As Object, ByVal e As WinGridQueryFilterStringEventArgs)
