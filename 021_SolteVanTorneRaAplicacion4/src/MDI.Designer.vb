Partial Class MDI
    Inherits Gui.Forms.WinForm

    Friend WithEvents tabctlpestanias As Gui.Forms.WinTabControl
    Friend WithEvents WinPanelSeparadorToolbar As EvlaRex.WinPanelTortafen
    Friend WithEvents WinPanelPictureToken As EvlaRex.WinPanelTortafen
    Friend WithEvents WinPanelSuperiorPicturetoken As EvlaRex.WinPanelTortafen
    Friend WithEvents WinPanelDerechaDePanelIzquierda As EvlaRex.WinPanelTortafen
    Friend WithEvents WinPanelInferiorPicturetoken As EvlaRex.WinPanelTortafen
    Friend WithEvents WinLinkLabelWeb As Gui.Forms.WinLinkLabel
    Friend WithEvents WinLinkLabelIdioma As Gui.Forms.WinLinkLabel
    Friend WithEvents WinLinkLabelAyudaEnLinea As Gui.Forms.WinLinkLabel
    Friend WithEvents WinLabelBarra2 As Gui.Forms.WinLabel
    Friend WithEvents WinLabelBarra As Gui.Forms.WinLabel
End Class
