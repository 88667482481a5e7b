Partial Class FormTipoPlantilla

#Region "Dispose"

  'Overrides dispose so it can clean up the component list
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not components Is Nothing Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

#End Region

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

#Region "Components"
  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  Friend WithEvents labelTipoPlantilla As Gui.Forms.WinLabel
  Friend WithEvents comboTipoPlantilla As Gui.Forms.WinComboBox
  Friend WithEvents buttonCancelar As Gui.Forms.WinButton
  Friend WithEvents buttonAceptar As Gui.Forms.WinButton
  Friend WithEvents WinRoundPanel1 As PanelRedondo
#End Region

#Region "Initialize Component"
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.labelTipoPlantilla = New Gui.Forms.WinLabel()
    Me.comboTipoPlantilla = New Gui.Forms.WinComboBox()
    Me.buttonCancelar = New Gui.Forms.WinButton()
    Me.buttonAceptar = New Gui.Forms.WinButton()
    Me.WinRoundPanel1 = New PanelRedondo()
    Me.WinRoundPanel1.SuspendLayout()
    Me.SuspendLayout()
    '
    'labelTipoPlantilla
    '
    Me.labelTipoPlantilla.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
    Me.labelTipoPlantilla.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.labelTipoPlantilla.Font = New System.Drawing.Font("Tahoma", 10.0!)
    Me.labelTipoPlantilla.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.labelTipoPlantilla.Location = New System.Drawing.Point(32, 24)
    Me.labelTipoPlantilla.Multiline = True
    Me.labelTipoPlantilla.Name = "labelTipoPlantilla"
    Me.labelTipoPlantilla.ReadOnly = True
    Me.labelTipoPlantilla.ResourceKeyForTooltip = Nothing
    Me.labelTipoPlantilla.Size = New System.Drawing.Size(100, 20)
    Me.labelTipoPlantilla.TabIndex = 16
    Me.labelTipoPlantilla.TabStop = False
    Me.labelTipoPlantilla.Text = "Tipo Plantilla"
    '
    'comboTipoPlantilla
    '
    Me.comboTipoPlantilla.AutoComplete = False
    Me.comboTipoPlantilla.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.comboTipoPlantilla.CurrentEditionMode = Gui.EditionModes.None
    Me.comboTipoPlantilla.DisplayMember = Nothing
    Me.comboTipoPlantilla.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.comboTipoPlantilla.Font = New System.Drawing.Font("Tahoma", 10.0!)
    Me.comboTipoPlantilla.Location = New System.Drawing.Point(136, 16)
    Me.comboTipoPlantilla.Name = "comboTipoPlantilla"
    Me.comboTipoPlantilla.ResourceKeyForTooltip = Nothing
    Me.comboTipoPlantilla.Size = New System.Drawing.Size(400, 24)
    Me.comboTipoPlantilla.TabIndex = 1
    Me.comboTipoPlantilla.ValueMember = Nothing
    '
    'buttonCancelar
    '
    Me.buttonCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
    Me.buttonCancelar.Location = New System.Drawing.Point(104, 8)
    Me.buttonCancelar.Name = "buttonCancelar"
    Me.buttonCancelar.ResourceKeyForBgImage = Nothing
    Me.buttonCancelar.ResourceKeyForTooltip = Nothing
    Me.buttonCancelar.Size = New System.Drawing.Size(90, 25)
    Me.buttonCancelar.TabIndex = 18
    Me.buttonCancelar.Text = "Cancelar"
    '
    'buttonAceptar
    '
    Me.buttonAceptar.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.buttonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.buttonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
    Me.buttonAceptar.Location = New System.Drawing.Point(8, 8)
    Me.buttonAceptar.Name = "buttonAceptar"
    Me.buttonAceptar.ResourceKeyForBgImage = Nothing
    Me.buttonAceptar.ResourceKeyForTooltip = Nothing
    Me.buttonAceptar.Size = New System.Drawing.Size(90, 25)
    Me.buttonAceptar.TabIndex = 17
    Me.buttonAceptar.Text = "Aceptar"
    '
    'WinRoundPanel1
    '
    Me.WinRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
    Me.WinRoundPanel1.Controls.Add(Me.buttonCancelar)
    Me.WinRoundPanel1.Controls.Add(Me.buttonAceptar)
    Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
    Me.WinRoundPanel1.Location = New System.Drawing.Point(312, 56)
    Me.WinRoundPanel1.Name = "WinRoundPanel1"
    Me.WinRoundPanel1.Size = New System.Drawing.Size(200, 40)
    Me.WinRoundPanel1.TabIndex = 19
    '
    'FormTipoPlantilla
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(576, 110)
    Me.Controls.Add(Me.WinRoundPanel1)
    Me.Controls.Add(Me.comboTipoPlantilla)
    Me.Controls.Add(Me.labelTipoPlantilla)
    Me.Name = "FormTipoPlantilla"
    Me.Text = "Selección de Plantilla"
    Me.Controls.SetChildIndex(Me.labelTipoPlantilla, 0)
    Me.Controls.SetChildIndex(Me.comboTipoPlantilla, 0)
    Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
    Me.WinRoundPanel1.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
#End Region

End Class
