Partial Class FormDocumentos
    Inherits Gui.Forms.WinForm
    Friend WithEvents CheckBoxEnvioAdministracion As Gui.Forms.WinCheckBox
    Public WithEvents TextBoxExpedienteCodigoArchivo As Gui.Forms.WinTextBox
    Friend WithEvents GroupBoxTipoDocumento As Gui.Forms.WinGroupBox
    Friend WithEvents CheckBoxNuevoDocumento As Gui.Forms.WinCheckBox
    Friend WithEvents CheckBoxModificacions As Gui.Forms.WinCheckBox
    Friend WithEvents CheckBoxCambiosEdif As Gui.Forms.WinCheckBox
    Friend WithEvents CheckBoxCambiosNonEdif As Gui.Forms.WinCheckBox
    Friend WithEvents CheckBoxAdicional As Gui.Forms.WinCheckBox


#Region " Windows Form Designer generated code "


    Public WithEvents WinDataGridProfesionales As Gui.Forms.WinDataGrid

#End Region

    Friend WithEvents GroupBoxSustanciales As Gui.Forms.WinGroupBox
    Friend WithEvents rbtModificacionesNoSustanciales As Gui.Forms.WinRadioButton
    Friend WithEvents rbtModificacionesSustanciales As Gui.Forms.WinRadioButton
    Friend WithEvents ComboBoxEntregadoEn As Gui.Forms.WinComboBox
    Friend WithEvents labelDelegacionEntrega As Gui.Forms.WinLabel
    Friend WithEvents pictureOtrosTecnicos As Gui.Forms.WinPictureBox
    Friend WithEvents GroupBoxNuevoCalculoTiposModificaciones As Gui.Forms.WinGroupBox
    Friend WithEvents GroupBoxNuevoCalculoTipoCorreccion As Gui.Forms.WinGroupBox
    Friend WithEvents rbtNuevoCalculoModificacionesSustanciales As Gui.Forms.WinRadioButton
    Friend WithEvents rbtNuevoCalculoModificacionesBasicas As Gui.Forms.WinRadioButton
    Friend WithEvents CheckBoxNuevoCalculoModificaciones As Gui.Forms.WinCheckBox
    Friend WithEvents checkBoxNuevoCalculoNuevoDocumento As Gui.Forms.WinCheckBox
    Public WithEvents comboTipoTramiteMunicipal As Gui.Forms.WinComboBox
    Friend WithEvents labelTramiteMunicipal As Gui.Forms.WinLabel
    Public WithEvents comboTipoGrupoObra As Gui.Forms.WinComboBox
    Friend WithEvents ComboFaseDocumentacion As Gui.Forms.WinComboBox
    Friend WithEvents LabelFase As Gui.Forms.WinLabel
    Friend WithEvents GroupBoxObservaciones As Gui.Forms.WinGroupBox
    Friend WithEvents WinLabelTituloComplementario As Gui.Forms.WinLabel
    Friend WithEvents WinLinkLabeInfo As Gui.Forms.WinLinkLabel
    Friend WithEvents groupgridatributos As Gui.Forms.WinGroupBox
    Public WithEvents WinLinkLabelBajaAgentes As Gui.Forms.WinLinkLabel
    Friend WithEvents WinLinkLabelAltaAgentes As Gui.Forms.WinLinkLabel
    Public WithEvents WinLinkLabelBajapromotores As Gui.Forms.WinLinkLabel
    Friend WithEvents WinLinkLabelAltapromotores As Gui.Forms.WinLinkLabel
    Friend WithEvents WinLinkLabelAltaArquitectos As Gui.Forms.WinLinkLabel
    Public WithEvents WinLinkLabelBajaArquitectos As Gui.Forms.WinLinkLabel
    Friend WithEvents WinLinkLabelCambiartipoEncargo As Gui.Forms.WinLinkLabel
    Friend WithEvents CheckBoxRequerimientoMunicipal As Gui.Forms.WinCheckBox
    Friend WithEvents labelorigen As Gui.Forms.WinLabel
    Friend WithEvents ToolTipDoc As System.Windows.Forms.ToolTip
End Class
