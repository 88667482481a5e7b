''' <summary>
''' Exposes, read-only, the WinPanel an object offers through WinContextMenu.
''' </summary>
Public Interface IContextMenuProvider
    ReadOnly Property WinContextMenu() As WinPanel

End Interface
