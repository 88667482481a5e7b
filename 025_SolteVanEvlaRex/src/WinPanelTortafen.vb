Imports Gui.Forms

''' <summary>
''' The application's plain panel (title bars, separators and info panels of the explorer, the MDI
''' and the document-structure screen). It is a Gui.Forms.WinPanel: the designers set its colours,
''' AllowChangeColor and layout, and it takes part in language and colour changes as a WinPanel.
''' </summary>
Public Class WinPanelTortafen
    Inherits Gui.Forms.WinPanel

End Class
