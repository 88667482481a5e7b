Partial Class FormDatosTecnicos
    Inherits Gui.Forms.WinForm

    Friend WithEvents CheckBoxAdicional As Gui.Forms.WinCheckBox
    Friend WithEvents CheckBoxCambiosNonEdif As Gui.Forms.WinCheckBox
    Friend WithEvents CheckBoxCambiosEdif As Gui.Forms.WinCheckBox
    Friend WithEvents CheckBoxModificacions As Gui.Forms.WinCheckBox
    Friend WithEvents CheckBoxNuevoDocumento As Gui.Forms.WinCheckBox
    Friend WithEvents GroupBoxSustanciales As Gui.Forms.WinGroupBox
    Friend WithEvents ToolTipUsos As System.Windows.Forms.ToolTip
    Public WithEvents buttonGuardar As Gui.Forms.WinButton
    Friend WithEvents chkDireccionVisada As Gui.Forms.WinCheckBox
    Friend WithEvents CheckedListTiposInstalaciones As System.Windows.Forms.CheckedListBox
    Friend WithEvents CheckedListElementosSingulares As System.Windows.Forms.CheckedListBox
    Friend WithEvents LabeltipoInstalaciones As Gui.Forms.WinLabel
    Friend WithEvents TxtElementosSingulares As Gui.Forms.WinTextBox
    Friend WithEvents txtReformasParciales As Gui.Forms.WinTextBox
    Friend WithEvents txtTiposInstalaciones As Gui.Forms.WinTextBox
    Friend WithEvents LabelTipoReformaParcial As Gui.Forms.WinLabel
    Friend WithEvents ChkSuperficiesNoRequierenRevisionNormativa As Gui.Forms.WinCheckBox

End Class
