Partial Class FormDatosTecnicosNuevoCalculo
    Inherits Gui.Forms.WinForm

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

    Friend WithEvents chkEdificacion As Gui.Forms.WinCheckBox
    Friend WithEvents chkObraNueva As Gui.Forms.WinCheckBox
    Friend WithEvents chkElementosSingulares As Gui.Forms.WinCheckBox
    Friend WithEvents cmbElementosSingulares As Gui.Forms.WinComboBox
    Friend WithEvents chkDemolicionParcial As Gui.Forms.WinCheckBox
    Friend WithEvents GroupBoxTiposModificaciones As Gui.Forms.WinGroupBox
    Friend WithEvents LabelSuperficie As Gui.Forms.WinLabel
    Friend WithEvents txtSuperficie As Gui.Forms.WinTextBox
    Friend WithEvents GroupBoxComplejidad As Gui.Forms.WinGroupBox
    Friend WithEvents txtCdvFinal As Gui.Forms.WinTextBox
    Friend WithEvents labelMotivo As Gui.Forms.WinLabel
    Friend WithEvents comboMotivo As Gui.Forms.WinComboBox
    Friend WithEvents txtCdv As Gui.Forms.WinTextBox
    Friend WithEvents checkedListReformasParciales As System.Windows.Forms.CheckedListBox
    Friend WithEvents labelPrecioVisado As Gui.Forms.WinLabel
    Friend WithEvents txtPrecio As Gui.Forms.WinTextBox
    Friend WithEvents labelPrecioFinal As Gui.Forms.WinLabel
    Friend WithEvents txtPrecioFinal As Gui.Forms.WinTextBox
    Friend WithEvents LabelComplejidadFinal As Gui.Forms.WinLabel
    Friend WithEvents labelComplejidad As Gui.Forms.WinLabel
    Friend WithEvents labelConfirmacion As Gui.Forms.WinLabel
    Friend WithEvents pictureConfirmacion As Gui.Forms.WinPictureBox
    Friend WithEvents buttonFinalizar As Gui.Forms.WinButton
    Friend WithEvents chkCambioUso As Gui.Forms.WinCheckBox
    Friend WithEvents PanelFinalizar As PanelRedondo
    Friend WithEvents chkReformaParcial As Gui.Forms.WinCheckBox
    Friend WithEvents chkReformaCompleta As Gui.Forms.WinCheckBox
End Class
