Imports Gui.Forms

Partial Class FormDatosTecnicos
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

    Friend WithEvents GridSuperficies As Gui.Forms.WinDataGrid

    Friend WithEvents LabelNumeroViviendas As Gui.Forms.WinLabel
        Friend WithEvents labelPem As Gui.Forms.WinLabel
        Friend WithEvents txtNumeroViviendas As Gui.Forms.WinTextBox
        Friend WithEvents txtPEM As Gui.Forms.WinTextBox
        Friend WithEvents txtNumeroViviendasAfectadas As Gui.Forms.WinTextBox
    Friend WithEvents labelNumeroViviendasAfectadas As Gui.Forms.WinLabel
        Friend WithEvents panelBotones As PanelRedondo
        Public WithEvents buttonCancelar As Gui.Forms.WinButton

        Friend WithEvents groupboxsuperfcies As Gui.Forms.WinGroupBox
    Friend WithEvents groupDatos As Gui.Forms.WinGroupBox
    Friend WithEvents rbtModificacionesNoSustanciales As Gui.Forms.WinRadioButton
    Friend WithEvents rbtModificacionesSustanciales As Gui.Forms.WinRadioButton
    Friend WithEvents GroupBoxDocumentacionParcial As Gui.Forms.WinGroupBox
    Friend WithEvents checkedListDocumentacionVisada As System.Windows.Forms.CheckedListBox
    Friend WithEvents GroupBoxTipoObra As Gui.Forms.WinGroupBox
    Friend WithEvents chkEdificacion As WinCheckBox
    Friend WithEvents chkObraNueva As WinCheckBox
    Friend WithEvents chkElementosSingulares As WinCheckBox
    Friend WithEvents cmbElementosSingulares As WinComboBox
    Friend WithEvents chkDemolicionParcial As WinCheckBox
    Friend WithEvents GroupBoxTiposModificaciones As WinGroupBox
    Friend WithEvents LabelSuperficie As WinLabel
    Friend WithEvents txtSuperficie As WinTextBox
    Friend WithEvents GroupBoxComplejidad As WinGroupBox
    Friend WithEvents txtCdvFinal As WinTextBox
    Friend WithEvents labelMotivo As WinLabel
    Friend WithEvents comboMotivo As WinComboBox
    Friend WithEvents txtCdv As WinTextBox
    Friend WithEvents checkedListReformasParciales As CheckedListBox
    Friend WithEvents labelPrecioVisado As WinLabel
    Friend WithEvents txtPrecio As WinTextBox
    Friend WithEvents labelPrecioFinal As WinLabel
    Friend WithEvents txtPrecioFinal As WinTextBox
    Friend WithEvents LabelComplejidadFinal As WinLabel
    Friend WithEvents labelComplejidad As WinLabel
    Friend WithEvents labelConfirmacion As WinLabel
    Friend WithEvents pictureConfirmacion As WinPictureBox
    Friend WithEvents buttonFinalizar As WinButton
    Friend WithEvents chkCambioUso As Gui.Forms.WinCheckBox
    Friend WithEvents PanelFinalizar As PanelRedondo
    Friend WithEvents chkReformaParcial As Gui.Forms.WinCheckBox
    Friend WithEvents chkReformaCompleta As Gui.Forms.WinCheckBox
End Class
