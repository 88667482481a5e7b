Partial Class FormDatosTecnicosNuevoCalculo2016
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

    Friend WithEvents comboMotivo As Gui.Forms.WinComboBox
    Friend WithEvents txtCdv As Gui.Forms.WinTextBox
    Friend WithEvents labelPrecioVisado As Gui.Forms.WinLabel
    Friend WithEvents txtPrecio As Gui.Forms.WinTextBox
    Friend WithEvents labelPrecioFinal As Gui.Forms.WinLabel
    Friend WithEvents txtPrecioFinal As Gui.Forms.WinTextBox
    Friend WithEvents LabelComplejidadFinal As Gui.Forms.WinLabel
    Friend WithEvents labelComplejidad As Gui.Forms.WinLabel
    Friend WithEvents labelConfirmacion As Gui.Forms.WinLabel
    Friend WithEvents pictureConfirmacion As Gui.Forms.WinPictureBox
    Friend WithEvents buttonFinalizar As Gui.Forms.WinButton
    Friend WithEvents PanelFinalizar As PanelRedondo
    Friend WithEvents CheckBoxModificacions As Gui.Forms.WinCheckBox
    Friend WithEvents CheckBoxNuevoDocumento As Gui.Forms.WinCheckBox
    Friend WithEvents ToolTipUsos As System.Windows.Forms.ToolTip
    Public WithEvents buttonGuardar As Gui.Forms.WinButton
End Class
