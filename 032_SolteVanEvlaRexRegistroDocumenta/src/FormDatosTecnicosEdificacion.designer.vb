Partial Class FormDatosTecnicosEdificacion
    Inherits Gui.Forms.WinForm

    Friend WithEvents labelPmbAplicacion As Gui.Forms.WinLabel
    Friend WithEvents labelPmbEntrada As Gui.Forms.WinLabel
    Friend WithEvents groupHonorarios As Gui.Forms.WinGroupBox
    Friend WithEvents textboxHonorariosRec As Gui.Forms.WinTextBox
    Friend WithEvents LabelHonorariosRec As Gui.Forms.WinLabel
    Friend WithEvents labelHonorariosReales As Gui.Forms.WinLabel
    Friend WithEvents labelHonorariosFinales As Gui.Forms.WinLabel
    Friend WithEvents textboxHonorariosReales As Gui.Forms.WinTextBox
    Friend WithEvents textboxHonorariosFinales As Gui.Forms.WinTextBox
    Friend WithEvents comboTipoBaremacion As Gui.Forms.WinComboBox
    Friend WithEvents textBoxPmbEntrada As Gui.Forms.WinTextBox
    Friend WithEvents textBoxPmbAplicacion As Gui.Forms.WinTextBox
    Friend WithEvents textboxMcAnterior As Gui.Forms.WinTextBox
    Friend WithEvents textboxMcNegativo As Gui.Forms.WinTextBox
    Friend WithEvents LabelMcNegativo As Gui.Forms.WinLabel
    Friend WithEvents textboxMcPositivo As Gui.Forms.WinTextBox
    Friend WithEvents comboModulos As Gui.Forms.WinComboBox
    Friend WithEvents groupCoeficientes As Gui.Forms.WinGroupBox
    Friend WithEvents labelTipoBaremacion As Gui.Forms.WinLabel
    Friend WithEvents labelMotivo As Gui.Forms.WinLabel
    Friend WithEvents comboMotivo As Gui.Forms.WinComboBox
    Friend WithEvents LabelCaAnual As Gui.Forms.WinLabel
    Friend WithEvents labelCa As Gui.Forms.WinLabel
    Friend WithEvents textboxCaAnual As Gui.Forms.WinTextBox
    Friend WithEvents textboxCa As Gui.Forms.WinTextBox
    Friend WithEvents panelBotones As PanelRedondo
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonGuardar As Gui.Forms.WinButton
    Friend WithEvents dtPickerFechaEntrada As Gui.Forms.WinDateTimePicker
    Friend WithEvents labelConfirmacion As Gui.Forms.WinLabel
    Friend WithEvents pictureConfirmacion As Gui.Forms.WinPictureBox
    Friend WithEvents LabelMcAnterior As Gui.Forms.WinLabel
    Friend WithEvents LabelMcPositivo As Gui.Forms.WinLabel
    Friend WithEvents labelModulo As Gui.Forms.WinLabel
    Friend WithEvents GridSuperficiesPlanta As Gui.Forms.WinDataGrid
    Friend WithEvents GridSuperficies As Gui.Forms.WinDataGrid
    Friend WithEvents textBoxMcNeg As Gui.Forms.WinTextBox
    Friend WithEvents textBoxSuperficie As Gui.Forms.WinTextBox
    Friend WithEvents textboxMcPos As Gui.Forms.WinTextBox
    Friend WithEvents LabelMcPos As Gui.Forms.WinLabel
    Friend WithEvents textboxNumeroViviendas As Gui.Forms.WinTextBox
    Friend WithEvents labelNumeroViviendasAfectadas As Gui.Forms.WinLabel
    Friend WithEvents textboxNumeroViviendasAfectadas As Gui.Forms.WinTextBox
    Friend WithEvents LabelNumeroViviendas As Gui.Forms.WinLabel
    Friend WithEvents LabelSuperficie As Gui.Forms.WinLabel
    Friend WithEvents LabelMcNeg As Gui.Forms.WinLabel
    Friend WithEvents GroupSuperficies As Gui.Forms.WinGroupBox
    Friend WithEvents TextBoxPem As Gui.Forms.WinTextBox
    Friend WithEvents ButtonGuardarDatosTecnicos As Gui.Forms.WinButton
    Friend WithEvents labelPem As Gui.Forms.WinLabel
    Friend WithEvents buttonFinalizar As Gui.Forms.WinButton
    Friend WithEvents PanelGuardar As PanelRedondo

End Class
