Imports Gui.Forms

''' <summary>
''' The application's plain splitter (the one beside TorneRa's explorer in the MDI). It is a
''' Gui.Forms.WinSplitter: the designers set its colours, AllowChangeColor, MinSize and MinExtra.
''' </summary>
Public Class WinSplitterTortafen
    Inherits Gui.Forms.WinSplitter

End Class
