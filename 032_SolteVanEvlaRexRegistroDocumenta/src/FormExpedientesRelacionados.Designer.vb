Partial Public Class FormExpedientesRelacionados

#Region " Métodos Dispose "

       Protected Overrides Sub Dispose(ByVal disposing As Boolean)
           If disposing Then
               If Not (components Is Nothing) Then
                   components.Dispose()
               End If
           End If
           MyBase.Dispose(disposing)
       End Sub

#End Region
#Region " Declaraciones de controles (reemplazar con el ResXExtractor) "
	Private components As System.ComponentModel.IContainer
	Friend WithEvents WinListViewExpedientes As Gui.Forms.WinListView
	Friend WithEvents WinLabelExpediente As Gui.Forms.WinLabel
	Friend WithEvents WinTextBoxExpediente As Gui.Forms.WinTextBox
	Friend WithEvents WinLabelExpRelacionado As Gui.Forms.WinLabel
	Friend WithEvents WinTextBoxExpRelacionado As Gui.Forms.WinTextBox
	Friend WithEvents WinLabelTipoRelacion As Gui.Forms.WinLabel
	Friend WithEvents WinComboBoxTiposRelacion As Gui.Forms.WinComboBox
	Friend WithEvents WinLabelObservaciones As Gui.Forms.WinLabel
	Friend WithEvents WinTextBoxObservaciones As Gui.Forms.WinTextBox
	Friend WithEvents WinRoundPanel1 As PanelRedondo
	Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
	Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
#End Region
	
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.WinListViewExpedientes = new Gui.Forms.WinListView
		Me.WinLabelExpediente = new Gui.Forms.WinLabel
		Me.WinTextBoxExpediente = new Gui.Forms.WinTextBox
		Me.WinLabelExpRelacionado = new Gui.Forms.WinLabel
		Me.WinTextBoxExpRelacionado = new Gui.Forms.WinTextBox
		Me.WinLabelTipoRelacion = new Gui.Forms.WinLabel
		Me.WinComboBoxTiposRelacion = new Gui.Forms.WinComboBox
		Me.WinLabelObservaciones = new Gui.Forms.WinLabel
		Me.WinTextBoxObservaciones = new Gui.Forms.WinTextBox
		Me.WinRoundPanel1 = new PanelRedondo
		Me.WinButtonCancelar = new Gui.Forms.WinButton
		Me.WinButtonAceptar = new Gui.Forms.WinButton
		Me.WinRoundPanel1.SuspendLayout
		Me.SuspendLayout
		'
		'WinListViewExpedientes
		'
		Me.WinListViewExpedientes.AllowColumnReorder = true
		Me.WinListViewExpedientes.BackColor = System.Drawing.Color.White
		Me.WinListViewExpedientes.FullRowSelect = true
		Me.WinListViewExpedientes.Location = New System.Drawing.Point(8, 8)
		Me.WinListViewExpedientes.MultiSelect = false
		Me.WinListViewExpedientes.Name = "WinListViewExpedientes"
		Me.WinListViewExpedientes.ResourceKeyForToolTip = Nothing
		Me.WinListViewExpedientes.ShowHandCursor = false
		Me.WinListViewExpedientes.Size = New System.Drawing.Size(528, 216)
		Me.WinListViewExpedientes.TabIndex = 1
		Me.WinListViewExpedientes.View = System.Windows.Forms.View.Details
		'
		'WinLabelExpediente
		'
		Me.WinLabelExpediente.AllowChangeColor = false
		Me.WinLabelExpediente.BackColor = System.Drawing.Color.FromArgb(CType(227, Byte), CType(227, Byte), CType(227, Byte))
		Me.WinLabelExpediente.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.WinLabelExpediente.Font = New System.Drawing.Font("Tahoma", 10!)
		Me.WinLabelExpediente.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
		Me.WinLabelExpediente.Location = New System.Drawing.Point(8, 232)
		Me.WinLabelExpediente.Multiline = true
		Me.WinLabelExpediente.Name = "WinLabelExpediente"
		Me.WinLabelExpediente.ReadOnly = true
		Me.WinLabelExpediente.ResourceKeyForTooltip = Nothing
		Me.WinLabelExpediente.Size = New System.Drawing.Size(112, 17)
		Me.WinLabelExpediente.TabIndex = 2
		Me.WinLabelExpediente.TabStop = false
		Me.WinLabelExpediente.Text = "Expediente:"
		'
		'WinTextBoxExpediente
		'
		Me.WinTextBoxExpediente.AllowChangeColor = false
		Me.WinTextBoxExpediente.CurrentEditionMode = Gui.EditionModes.None
		Me.WinTextBoxExpediente.DecimalNumber = 0R
		Me.WinTextBoxExpediente.Font = New System.Drawing.Font("Tahoma", 10!)
		Me.WinTextBoxExpediente.Location = New System.Drawing.Point(152, 229)
		Me.WinTextBoxExpediente.Name = "WinTextBoxExpediente"
		Me.WinTextBoxExpediente.NumberOfDecimalDigits = 2
		Me.WinTextBoxExpediente.ResourceKeyForTooltip = Nothing
		Me.WinTextBoxExpediente.Size = New System.Drawing.Size(136, 24)
		Me.WinTextBoxExpediente.StoreDecimalNumber = false
		Me.WinTextBoxExpediente.TabIndex = 3
		Me.WinTextBoxExpediente.Text = ""
		'
		'WinLabelExpRelacionado
		'
		Me.WinLabelExpRelacionado.AllowChangeColor = false
		Me.WinLabelExpRelacionado.BackColor = System.Drawing.Color.FromArgb(CType(227, Byte), CType(227, Byte), CType(227, Byte))
		Me.WinLabelExpRelacionado.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.WinLabelExpRelacionado.Font = New System.Drawing.Font("Tahoma", 10!)
		Me.WinLabelExpRelacionado.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
		Me.WinLabelExpRelacionado.Location = New System.Drawing.Point(8, 264)
		Me.WinLabelExpRelacionado.Multiline = true
		Me.WinLabelExpRelacionado.Name = "WinLabelExpRelacionado"
		Me.WinLabelExpRelacionado.ReadOnly = true
		Me.WinLabelExpRelacionado.ResourceKeyForTooltip = Nothing
		Me.WinLabelExpRelacionado.Size = New System.Drawing.Size(136, 17)
		Me.WinLabelExpRelacionado.TabIndex = 4
		Me.WinLabelExpRelacionado.TabStop = false
		Me.WinLabelExpRelacionado.Text = "Exp. Relacionado:"
		'
		'WinTextBoxExpRelacionado
		'
		Me.WinTextBoxExpRelacionado.AllowChangeColor = false
		Me.WinTextBoxExpRelacionado.CurrentEditionMode = Gui.EditionModes.None
		Me.WinTextBoxExpRelacionado.DecimalNumber = 0R
		Me.WinTextBoxExpRelacionado.Font = New System.Drawing.Font("Tahoma", 10!)
		Me.WinTextBoxExpRelacionado.Location = New System.Drawing.Point(152, 261)
		Me.WinTextBoxExpRelacionado.MaxLength = 10
		Me.WinTextBoxExpRelacionado.Name = "WinTextBoxExpRelacionado"
		Me.WinTextBoxExpRelacionado.NumberOfDecimalDigits = 2
		Me.WinTextBoxExpRelacionado.ResourceKeyForTooltip = Nothing
		Me.WinTextBoxExpRelacionado.Size = New System.Drawing.Size(136, 24)
		Me.WinTextBoxExpRelacionado.StoreDecimalNumber = false
		Me.WinTextBoxExpRelacionado.TabIndex = 5
		Me.WinTextBoxExpRelacionado.Text = ""
		'
		'WinLabelTipoRelacion
		'
		Me.WinLabelTipoRelacion.AllowChangeColor = false
		Me.WinLabelTipoRelacion.BackColor = System.Drawing.Color.FromArgb(CType(227, Byte), CType(227, Byte), CType(227, Byte))
		Me.WinLabelTipoRelacion.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.WinLabelTipoRelacion.Font = New System.Drawing.Font("Tahoma", 10!)
		Me.WinLabelTipoRelacion.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
		Me.WinLabelTipoRelacion.Location = New System.Drawing.Point(8, 295)
		Me.WinLabelTipoRelacion.Multiline = true
		Me.WinLabelTipoRelacion.Name = "WinLabelTipoRelacion"
		Me.WinLabelTipoRelacion.ReadOnly = true
		Me.WinLabelTipoRelacion.ResourceKeyForTooltip = Nothing
		Me.WinLabelTipoRelacion.Size = New System.Drawing.Size(136, 17)
		Me.WinLabelTipoRelacion.TabIndex = 8
		Me.WinLabelTipoRelacion.TabStop = false
		Me.WinLabelTipoRelacion.Text = "Tipo Relación:"
		'
		'WinComboBoxTiposRelacion
		'
		Me.WinComboBoxTiposRelacion.AllowChangeColor = false
		Me.WinComboBoxTiposRelacion.AutoComplete = false
		Me.WinComboBoxTiposRelacion.CurrentEditionMode = Gui.EditionModes.NotMandatory
		Me.WinComboBoxTiposRelacion.DisplayMember = Nothing
		Me.WinComboBoxTiposRelacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.WinComboBoxTiposRelacion.Font = New System.Drawing.Font("Tahoma", 10!)
		Me.WinComboBoxTiposRelacion.Location = New System.Drawing.Point(152, 292)
		Me.WinComboBoxTiposRelacion.Name = "WinComboBoxTiposRelacion"
		Me.WinComboBoxTiposRelacion.ResourceKeyForTooltip = Nothing
		Me.WinComboBoxTiposRelacion.Size = New System.Drawing.Size(253, 24)
		Me.WinComboBoxTiposRelacion.TabIndex = 9
		Me.WinComboBoxTiposRelacion.ValueMember = Nothing
		'
		'WinLabelObservaciones
		'
		Me.WinLabelObservaciones.AllowChangeColor = false
		Me.WinLabelObservaciones.BackColor = System.Drawing.Color.FromArgb(CType(227, Byte), CType(227, Byte), CType(227, Byte))
		Me.WinLabelObservaciones.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.WinLabelObservaciones.Font = New System.Drawing.Font("Tahoma", 10!)
		Me.WinLabelObservaciones.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
		Me.WinLabelObservaciones.Location = New System.Drawing.Point(8, 331)
		Me.WinLabelObservaciones.Multiline = true
		Me.WinLabelObservaciones.Name = "WinLabelObservaciones"
		Me.WinLabelObservaciones.ReadOnly = true
		Me.WinLabelObservaciones.ResourceKeyForTooltip = Nothing
		Me.WinLabelObservaciones.Size = New System.Drawing.Size(136, 17)
		Me.WinLabelObservaciones.TabIndex = 10
		Me.WinLabelObservaciones.TabStop = false
		Me.WinLabelObservaciones.Text = "Observaciones:"
		'
		'WinTextBoxObservaciones
		'
		Me.WinTextBoxObservaciones.AllowChangeColor = false
		Me.WinTextBoxObservaciones.CurrentEditionMode = Gui.EditionModes.NotMandatory
		Me.WinTextBoxObservaciones.DecimalNumber = 0R
		Me.WinTextBoxObservaciones.Font = New System.Drawing.Font("Tahoma", 10!)
		Me.WinTextBoxObservaciones.HideSelection = false
		Me.WinTextBoxObservaciones.Location = New System.Drawing.Point(152, 328)
		Me.WinTextBoxObservaciones.MaxLength = 250
		Me.WinTextBoxObservaciones.Multiline = true
		Me.WinTextBoxObservaciones.Name = "WinTextBoxObservaciones"
		Me.WinTextBoxObservaciones.NumberOfDecimalDigits = 2
		Me.WinTextBoxObservaciones.ResourceKeyForTooltip = Nothing
		Me.WinTextBoxObservaciones.Size = New System.Drawing.Size(383, 42)
		Me.WinTextBoxObservaciones.StoreDecimalNumber = false
		Me.WinTextBoxObservaciones.TabIndex = 11
		Me.WinTextBoxObservaciones.Text = ""
		'
		'WinRoundPanel1
		'
		Me.WinRoundPanel1.AllowChangeColor = false
		Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
		Me.WinRoundPanel1.Controls.Add(Me.WinButtonCancelar)
		Me.WinRoundPanel1.Controls.Add(Me.WinButtonAceptar)
		Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10!)
		Me.WinRoundPanel1.Location = New System.Drawing.Point(365, 385)
		Me.WinRoundPanel1.Name = "WinRoundPanel1"
		Me.WinRoundPanel1.Size = New System.Drawing.Size(168, 40)
		Me.WinRoundPanel1.TabIndex = 27
		'
		'WinButtonCancelar
		'
		Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8!)
		Me.WinButtonCancelar.Location = New System.Drawing.Point(88, 8)
		Me.WinButtonCancelar.Name = "WinButtonCancelar"
		Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
		Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
		Me.WinButtonCancelar.Size = New System.Drawing.Size(75, 24)
		Me.WinButtonCancelar.TabIndex = 28
		Me.WinButtonCancelar.Text = "CANCELAR"
		'
		'WinButtonAceptar
		'
		Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8!)
		Me.WinButtonAceptar.Location = New System.Drawing.Point(8, 8)
		Me.WinButtonAceptar.Name = "WinButtonAceptar"
		Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
		Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
		Me.WinButtonAceptar.Size = New System.Drawing.Size(75, 24)
		Me.WinButtonAceptar.TabIndex = 27
		Me.WinButtonAceptar.Text = "ACEPTAR"
		'
		'FormExpedientesRelacionados
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(664, 534)
		Me.Controls.Add(Me.WinRoundPanel1)
		Me.Controls.Add(Me.WinTextBoxObservaciones)
		Me.Controls.Add(Me.WinLabelObservaciones)
		Me.Controls.Add(Me.WinComboBoxTiposRelacion)
		Me.Controls.Add(Me.WinLabelTipoRelacion)
		Me.Controls.Add(Me.WinTextBoxExpRelacionado)
		Me.Controls.Add(Me.WinLabelExpRelacionado)
		Me.Controls.Add(Me.WinTextBoxExpediente)
		Me.Controls.Add(Me.WinLabelExpediente)
		Me.Controls.Add(Me.WinListViewExpedientes)
		Me.Name = "FormExpedientesRelacionados"
		Me.Text = "FormExpedientesRelacionados"
		Me.Controls.SetChildIndex(Me.WinListViewExpedientes, 0)
		Me.Controls.SetChildIndex(Me.WinLabelExpediente, 0)
		Me.Controls.SetChildIndex(Me.WinTextBoxExpediente, 0)
		Me.Controls.SetChildIndex(Me.WinLabelExpRelacionado, 0)
		Me.Controls.SetChildIndex(Me.WinTextBoxExpRelacionado, 0)
		Me.Controls.SetChildIndex(Me.WinLabelTipoRelacion, 0)
		Me.Controls.SetChildIndex(Me.WinComboBoxTiposRelacion, 0)
		Me.Controls.SetChildIndex(Me.WinLabelObservaciones, 0)
		Me.Controls.SetChildIndex(Me.WinTextBoxObservaciones, 0)
		Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
		Me.WinRoundPanel1.ResumeLayout(false)
		Me.ResumeLayout(false)
	End Sub

End Class
