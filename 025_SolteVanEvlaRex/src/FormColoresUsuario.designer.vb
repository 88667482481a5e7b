Partial Class FormColoresUsuario
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys

    Friend WithEvents buttonColorTextboxMan As Gui.Forms.WinButton
    Friend WithEvents labelColorTextboxMan As Gui.Forms.WinLabel
    Friend WithEvents buttonColorTextboxNotMan As Gui.Forms.WinButton
    Friend WithEvents labelColorTextboxNotMan As Gui.Forms.WinLabel
    Friend WithEvents buttonColorPanelIzq As Gui.Forms.WinButton
    Friend WithEvents labelColorPanelIzq As Gui.Forms.WinLabel
    Friend WithEvents buttonColorMenuContext As Gui.Forms.WinButton
    Friend WithEvents labelColorMenuContext As Gui.Forms.WinLabel
    Friend WithEvents buttonColorLabelMenuContext As Gui.Forms.WinButton
    Friend WithEvents buttonColorMenuContextBordes As Gui.Forms.WinButton
    Friend WithEvents labelColorMenuContextBordes As Gui.Forms.WinLabel
    Friend WithEvents buttonColorPanelesBordes As Gui.Forms.WinButton
    Friend WithEvents labelColorPanelesBordes As Gui.Forms.WinLabel
    Friend WithEvents LabelPanelesBordes As Gui.Forms.WinLabel
    Friend WithEvents ButtonColorForm As Gui.Forms.WinButton
    Friend WithEvents labelColorForm As Gui.Forms.WinLabel
    Friend WithEvents buttonValoresIniciales As Gui.Forms.WinButton
    Friend WithEvents buttonColorPanelRedondo As Gui.Forms.WinButton
    Friend WithEvents labelColorPanelRedondo As Gui.Forms.WinLabel
    Friend WithEvents labelPanelRedondo As Gui.Forms.WinLabel
    Friend WithEvents buttonColorTituloGroupBox As Gui.Forms.WinButton
    Friend WithEvents labelColorTituloGroupBox As Gui.Forms.WinLabel
    Friend WithEvents labelTituloGroupBox As Gui.Forms.WinLabel
    Friend WithEvents buttonColorPanelToolbar As Gui.Forms.WinButton
    Friend WithEvents labelColorPanelToolbar As Gui.Forms.WinLabel
    Friend WithEvents labelPanelToolbar As Gui.Forms.WinLabel
    Friend WithEvents buttonColorPanelPestanas As Gui.Forms.WinButton
    Friend WithEvents LabelColorPanelPestanas As Gui.Forms.WinLabel
    Friend WithEvents LabelPanelPestanas As Gui.Forms.WinLabel
    Friend WithEvents buttonColorPanelSeparador As Gui.Forms.WinButton
    Friend WithEvents LabelColorPanelSeparador As Gui.Forms.WinLabel
    Friend WithEvents LabelPanelSeparador As Gui.Forms.WinLabel
    Friend WithEvents buttonAceptar As Gui.Forms.WinButton
    Friend WithEvents buttonColorProgressBar As Gui.Forms.WinButton
    Friend WithEvents labelColorProgressBar As Gui.Forms.WinLabel
    Friend WithEvents labelProgressBar As Gui.Forms.WinLabel
    Friend WithEvents labelColorLabelMenuContext As Gui.Forms.WinLabel
    Friend WithEvents buttonColorPanelSeparadorToolbarSolap As Gui.Forms.WinButton
    Friend WithEvents LabelColorPanelSeparadorToolbarSolapas As Gui.Forms.WinLabel
    Friend WithEvents LabelPanelSeparadorToolbarSolapas As Gui.Forms.WinLabel
    Friend WithEvents buttonColorPanelExplorador As Gui.Forms.WinButton
    Friend WithEvents LabelColorPanelExplorador As Gui.Forms.WinLabel
    Friend WithEvents LabelPanelExplorador As Gui.Forms.WinLabel
    Friend WithEvents buttonColorMenu As Gui.Forms.WinButton
    Friend WithEvents labelColorMenu As Gui.Forms.WinLabel
    Friend WithEvents labelMenu As Gui.Forms.WinLabel
    Friend WithEvents labelColorPanelIzquierdaDegradado As Gui.Forms.WinLabel
    Friend WithEvents labelPanelIzquierdaDegradado As Gui.Forms.WinLabel
    Friend WithEvents buttonColorPanelIzquierdaDegradado As Gui.Forms.WinButton
End Class
