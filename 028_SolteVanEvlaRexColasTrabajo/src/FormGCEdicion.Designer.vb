Partial Class FormGCEdicion
  Inherits Gui.Forms.WinForm
  Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

  Friend WithEvents textboxDocumento As Gui.Forms.WinTextBox
  Friend WithEvents textboxCodExpediente As Gui.Forms.WinTextBox
  Friend WithEvents labelColegiado As Gui.Forms.WinLabel
  Friend WithEvents labelExpediente As Gui.Forms.WinLabel
  Friend WithEvents groupBoxSeguimiento As Gui.Forms.WinGroupBox
  Friend WithEvents labelEstadoResolucion As Gui.Forms.WinLabel
  Friend WithEvents labelFechaCierre As Gui.Forms.WinLabel
  Friend WithEvents labelEstado As Gui.Forms.WinLabel
  Friend WithEvents labelProceso As Gui.Forms.WinLabel
  Friend WithEvents labelDescripcion As Gui.Forms.WinLabel
  Friend WithEvents labelCausas As Gui.Forms.WinLabel
  Friend WithEvents labelSolucion As Gui.Forms.WinLabel
  Friend WithEvents labelUsuarioActual As Gui.Forms.WinLabel
  Friend WithEvents labelobservaciones As Gui.Forms.WinLabel
  Friend WithEvents labelFApertura As Gui.Forms.WinLabel
  Friend WithEvents labelTipoDeteccion As Gui.Forms.WinLabel
  Friend WithEvents groupboxUsuariosAcciones As Gui.Forms.WinGroupBox
  Friend WithEvents labelUsuarioCierra As Gui.Forms.WinLabel
  Friend WithEvents groupBoxIncidencia As Gui.Forms.WinGroupBox
  Friend WithEvents groupSGC As Gui.Forms.WinGroupBox
  Friend WithEvents WinDateTimePickerApertura As Gui.Forms.WinDateTimePicker
  Friend WithEvents WinPictureExp As Gui.Forms.WinPictureBox
  Friend WithEvents picturefechainicial As Gui.Forms.WinPictureBox
  Friend WithEvents pictureFechaFinal As Gui.Forms.WinPictureBox
  Friend WithEvents LabelSegundos As Gui.Forms.WinLabel
  Friend WithEvents labelminutos As Gui.Forms.WinLabel
  Friend WithEvents dtPickerFechaInicial As Gui.Forms.WinDateTimePicker
  Friend WithEvents NUpDownduracionSeg As Gui.Forms.WinNumericUpDown
  Friend WithEvents dtPickerFechaFinal As Gui.Forms.WinDateTimePicker
  Friend WithEvents NUpDownduracion As Gui.Forms.WinNumericUpDown
  Friend WithEvents labelAccion As Gui.Forms.WinLabel
  Friend WithEvents buttonAccionToGrid As Gui.Forms.WinButton
  Friend WithEvents textboxAccion As Gui.Forms.WinTextBox
  Friend WithEvents comboUsuarioAccion As Gui.Forms.WinComboBox
  Friend WithEvents dtPickerFechaFinalUsu As Gui.Forms.WinDateTimePicker
  Friend WithEvents dtPickerFechaInicialUsu As Gui.Forms.WinDateTimePicker
  Friend WithEvents textboxIdAccion As Gui.Forms.WinTextBox
  Friend WithEvents buttonUsuarioToGrid As Gui.Forms.WinButton
  Friend WithEvents groupboxUsuarios As Gui.Forms.WinGroupBox
  Friend WithEvents comboUsuario As Gui.Forms.WinComboBox
  Friend WithEvents picturefechainicialusu As Gui.Forms.WinPictureBox
  Friend WithEvents pictureFechaFinalusu As Gui.Forms.WinPictureBox
End Class
