Partial Class FormObraOficialAportaciones
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents LabelPc As Gui.Forms.WinLabel
    Friend WithEvents textboxPc As Gui.Forms.WinTextBox
    Friend WithEvents radio4 As Gui.Forms.WinRadioButton
    Friend WithEvents radio7 As Gui.Forms.WinRadioButton
    Friend WithEvents checkboxVivSocial As Gui.Forms.WinCheckBox
    Friend WithEvents groupPc As Gui.Forms.WinGroupBox
    Friend WithEvents labelPmb As Gui.Forms.WinLabel
    Friend WithEvents checkBoxAdmin As Gui.Forms.WinCheckBox
    Friend WithEvents textboxPmb As Gui.Forms.WinTextBox
    Friend WithEvents labelConfirmacion As Gui.Forms.WinLabel
    Friend WithEvents panelBotones As PanelRedondo
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonGuardar As Gui.Forms.WinButton
    Friend WithEvents groupfases As Gui.Forms.WinGroupBox
    Friend WithEvents GridFases As Gui.Forms.WinDataGrid
    Friend WithEvents groupPresupuestos As Gui.Forms.WinGroupBox
    Friend WithEvents textBoxPmbAplicacion As Gui.Forms.WinTextBox
    Friend WithEvents textBoxPmbEntrada As Gui.Forms.WinTextBox
    Friend WithEvents textboxPmbActual As Gui.Forms.WinTextBox
    Friend WithEvents labelPmbActual As Gui.Forms.WinLabel
    Friend WithEvents labelPmbAplicacion As Gui.Forms.WinLabel
    Friend WithEvents labelPmbEntrada As Gui.Forms.WinLabel
    Friend WithEvents groupHonorarios As Gui.Forms.WinGroupBox
    Friend WithEvents labelMotivo As Gui.Forms.WinLabel
    Friend WithEvents comboMotivo As Gui.Forms.WinComboBox
    Friend WithEvents textboxHonorariosRec As Gui.Forms.WinTextBox
    Friend WithEvents LabelHonorariosRec As Gui.Forms.WinLabel
    Friend WithEvents labelHonorariosReales As Gui.Forms.WinLabel
    Friend WithEvents labelHonorariosFinales As Gui.Forms.WinLabel
    Friend WithEvents textboxHonorariosReales As Gui.Forms.WinTextBox
    Friend WithEvents textboxHonorariosFinales As Gui.Forms.WinTextBox
    Friend WithEvents pictureConfirmacion As Gui.Forms.WinPictureBox
    Friend WithEvents radioB As Gui.Forms.WinRadioButton
    Friend WithEvents radioA As Gui.Forms.WinRadioButton
    Friend WithEvents radioC As Gui.Forms.WinRadioButton
    Friend WithEvents groupCoeficientes As Gui.Forms.WinGroupBox
    Friend WithEvents LabelCaAnual As Gui.Forms.WinLabel
    Friend WithEvents labelCa As Gui.Forms.WinLabel
    Friend WithEvents textboxCaAnual As Gui.Forms.WinTextBox
    Friend WithEvents textboxCa As Gui.Forms.WinTextBox
    Friend WithEvents dtPickerFechaEntrada As Gui.Forms.WinDateTimePicker
    Friend WithEvents textboxhr As Gui.Forms.WinTextBox
    Friend WithEvents labelHr As Gui.Forms.WinLabel
    Friend WithEvents textboxHb As Gui.Forms.WinTextBox
    Friend WithEvents labelHb As Gui.Forms.WinLabel
    Friend WithEvents labelFecha As Gui.Forms.WinLabel
    Friend WithEvents labelPorcenAplicadoHr As Gui.Forms.WinLabel
    Friend WithEvents labelPorcenAplicadoPc As Gui.Forms.WinLabel
    Friend WithEvents buttonCalcHr As Gui.Forms.WinButton
    Friend WithEvents buttonCalcPMb As Gui.Forms.WinButton
    Friend WithEvents LabelNumeroViviendas As Gui.Forms.WinLabel
    Friend WithEvents labelNumeroViviendasAfectadas As Gui.Forms.WinLabel
    Friend WithEvents labelPem As Gui.Forms.WinLabel
    Friend WithEvents TextBoxPem As Gui.Forms.WinTextBox
    Friend WithEvents textboxNumeroViviendas As Gui.Forms.WinTextBox
    Friend WithEvents textboxNumeroViviendasAfectadas As Gui.Forms.WinTextBox
    Friend WithEvents WinbuttonOO As Gui.Forms.WinButton
End Class
