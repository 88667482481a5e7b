Namespace SolteVan.TorneRa.RegistroDocumental
	Partial Public Class FormAlmacenarRTF
		Inherits Gui.Forms.WinForm

		''' <summary>
		''' Descripción de Dispose
		''' </summary>
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If (Not (components) Is Nothing) Then
					components.Dispose()
				End If

			End If
			MyBase.Dispose(disposing)
		End Sub

		Private components As System.ComponentModel.IContainer

		Friend WithEvents labelCarpeta As Gui.Forms.WinLabel
		Friend WithEvents buttonExaminar As Gui.Forms.WinButton
		Friend WithEvents textBoxCarpeta As Gui.Forms.WinTextBox
		Friend WithEvents textBoxNombreFichero As Gui.Forms.WinTextBox
		Friend WithEvents labelNombreFichero As Gui.Forms.WinLabel
		Friend WithEvents butonAlmacenar As Gui.Forms.WinButton
		Friend WithEvents radioPDF As Gui.Forms.WinRadioButton
		Friend WithEvents radioRTF As Gui.Forms.WinRadioButton
		Friend WithEvents buttonCancelar As Gui.Forms.WinButton

		''' <summary>
		''' InitializeComponent
		''' </summary>
		<System.Diagnostics.DebuggerStepThrough()> _
		Private Sub InitializeComponent()
			Me.labelCarpeta = New Gui.Forms.WinLabel
			Me.buttonExaminar = New Gui.Forms.WinButton
			Me.textBoxCarpeta = New Gui.Forms.WinTextBox
			Me.textBoxNombreFichero = New Gui.Forms.WinTextBox
			Me.labelNombreFichero = New Gui.Forms.WinLabel
			Me.butonAlmacenar = New Gui.Forms.WinButton
			Me.radioPDF = New Gui.Forms.WinRadioButton
			Me.radioRTF = New Gui.Forms.WinRadioButton
			Me.buttonCancelar = New Gui.Forms.WinButton
			Me.SuspendLayout()
			'
			'labelCarpeta
			'
			Me.labelCarpeta.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
			Me.labelCarpeta.BorderStyle = System.Windows.Forms.BorderStyle.None
			Me.labelCarpeta.Font = New System.Drawing.Font("Tahoma", 10.0!)
			Me.labelCarpeta.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
			Me.labelCarpeta.Location = New System.Drawing.Point(8, 64)
			Me.labelCarpeta.Multiline = True
			Me.labelCarpeta.Name = "labelCarpeta"
			Me.labelCarpeta.ReadOnly = True
			Me.labelCarpeta.ResourceKeyForTooltip = Nothing
			Me.labelCarpeta.Size = New System.Drawing.Size(80, 20)
			Me.labelCarpeta.TabIndex = 15
			Me.labelCarpeta.TabStop = False
			Me.labelCarpeta.Text = "Carpeta"
			'
			'buttonExaminar
			'
			Me.buttonExaminar.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.buttonExaminar.Font = New System.Drawing.Font("Tahoma", 8.0!)
			Me.buttonExaminar.Location = New System.Drawing.Point(24, 88)
			Me.buttonExaminar.Name = "buttonExaminar"
			Me.buttonExaminar.ResourceKeyForBgImage = Nothing
			Me.buttonExaminar.ResourceKeyForTooltip = Nothing
			Me.buttonExaminar.Size = New System.Drawing.Size(72, 22)
			Me.buttonExaminar.TabIndex = 14
			Me.buttonExaminar.Text = "Examinar..."
			'
			'textBoxCarpeta
			'
			Me.textBoxCarpeta.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
						Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.textBoxCarpeta.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
			Me.textBoxCarpeta.CurrentEditionMode = Gui.EditionModes.Mandatory
			Me.textBoxCarpeta.DecimalNumber = 0R
			Me.textBoxCarpeta.Font = New System.Drawing.Font("Tahoma", 10.0!)
			Me.textBoxCarpeta.Location = New System.Drawing.Point(96, 88)
			Me.textBoxCarpeta.MaxLength = 255
			Me.textBoxCarpeta.Name = "textBoxCarpeta"
			Me.textBoxCarpeta.NumberOfDecimalDigits = 2
			Me.textBoxCarpeta.ResourceKeyForTooltip = Nothing
			Me.textBoxCarpeta.Size = New System.Drawing.Size(296, 24)
			Me.textBoxCarpeta.StoreDecimalNumber = False
			Me.textBoxCarpeta.TabIndex = 13
			Me.textBoxCarpeta.Text = ""
			'
			'textBoxNombreFichero
			'
			Me.textBoxNombreFichero.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
			Me.textBoxNombreFichero.CurrentEditionMode = Gui.EditionModes.Mandatory
			Me.textBoxNombreFichero.DecimalNumber = 0R
			Me.textBoxNombreFichero.Font = New System.Drawing.Font("Tahoma", 10.0!)
			Me.textBoxNombreFichero.Location = New System.Drawing.Point(24, 32)
			Me.textBoxNombreFichero.MaxLength = 50
			Me.textBoxNombreFichero.Name = "textBoxNombreFichero"
			Me.textBoxNombreFichero.NumberOfDecimalDigits = 2
			Me.textBoxNombreFichero.ResourceKeyForTooltip = Nothing
			Me.textBoxNombreFichero.Size = New System.Drawing.Size(304, 24)
			Me.textBoxNombreFichero.StoreDecimalNumber = False
			Me.textBoxNombreFichero.TabIndex = 12
			Me.textBoxNombreFichero.Text = ""
			'
			'labelNombreFichero
			'
			Me.labelNombreFichero.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
			Me.labelNombreFichero.BorderStyle = System.Windows.Forms.BorderStyle.None
			Me.labelNombreFichero.Font = New System.Drawing.Font("Tahoma", 10.0!)
			Me.labelNombreFichero.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
			Me.labelNombreFichero.Location = New System.Drawing.Point(8, 8)
			Me.labelNombreFichero.Multiline = True
			Me.labelNombreFichero.Name = "labelNombreFichero"
			Me.labelNombreFichero.ReadOnly = True
			Me.labelNombreFichero.ResourceKeyForTooltip = Nothing
			Me.labelNombreFichero.Size = New System.Drawing.Size(128, 25)
			Me.labelNombreFichero.TabIndex = 11
			Me.labelNombreFichero.TabStop = False
			Me.labelNombreFichero.Text = "Nombre del archivo "
			'
			'butonAlmacenar
			'
			Me.butonAlmacenar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.butonAlmacenar.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.butonAlmacenar.Font = New System.Drawing.Font("Tahoma", 8.0!)
			Me.butonAlmacenar.Location = New System.Drawing.Point(232, 128)
			Me.butonAlmacenar.Name = "butonAlmacenar"
			Me.butonAlmacenar.ResourceKeyForBgImage = Nothing
			Me.butonAlmacenar.ResourceKeyForTooltip = Nothing
			Me.butonAlmacenar.Size = New System.Drawing.Size(75, 22)
			Me.butonAlmacenar.TabIndex = 16
			Me.butonAlmacenar.Text = "Guardar"
			'
			'radioPDF
			'
			Me.radioPDF.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.radioPDF.Font = New System.Drawing.Font("Tahoma", 10.0!)
			Me.radioPDF.Location = New System.Drawing.Point(336, 56)
			Me.radioPDF.Name = "radioPDF"
			Me.radioPDF.ResourceKeyForTooltip = Nothing
			Me.radioPDF.Size = New System.Drawing.Size(64, 24)
			Me.radioPDF.TabIndex = 18
			Me.radioPDF.Text = ".PDF"
			Me.radioPDF.Visible = False
			'
			'radioRTF
			'
			Me.radioRTF.Checked = True
			Me.radioRTF.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.radioRTF.Font = New System.Drawing.Font("Tahoma", 10.0!)
			Me.radioRTF.Location = New System.Drawing.Point(336, 32)
			Me.radioRTF.Name = "radioRTF"
			Me.radioRTF.ResourceKeyForTooltip = Nothing
			Me.radioRTF.Size = New System.Drawing.Size(56, 24)
			Me.radioRTF.TabIndex = 19
			Me.radioRTF.TabStop = True
			Me.radioRTF.Text = ".RTF"
			'
			'buttonCancelar
			'
			Me.buttonCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
			Me.buttonCancelar.Location = New System.Drawing.Point(312, 128)
			Me.buttonCancelar.Name = "buttonCancelar"
			Me.buttonCancelar.ResourceKeyForBgImage = Nothing
			Me.buttonCancelar.ResourceKeyForTooltip = Nothing
			Me.buttonCancelar.Size = New System.Drawing.Size(75, 22)
			Me.buttonCancelar.TabIndex = 20
			Me.buttonCancelar.Text = "Cancelar"
			'
			'FormAlmacenarRTF
			'
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
			Me.ClientSize = New System.Drawing.Size(416, 166)
			Me.Controls.Add(Me.buttonCancelar)
			Me.Controls.Add(Me.radioRTF)
			Me.Controls.Add(Me.radioPDF)
			Me.Controls.Add(Me.butonAlmacenar)
			Me.Controls.Add(Me.labelCarpeta)
			Me.Controls.Add(Me.buttonExaminar)
			Me.Controls.Add(Me.textBoxCarpeta)
			Me.Controls.Add(Me.textBoxNombreFichero)
			Me.Controls.Add(Me.labelNombreFichero)
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = "FormAlmacenarRTF"
			Me.Text = "Guardar archivo"
			Me.Controls.SetChildIndex(Me.labelNombreFichero, 0)
			Me.Controls.SetChildIndex(Me.textBoxNombreFichero, 0)
			Me.Controls.SetChildIndex(Me.textBoxCarpeta, 0)
			Me.Controls.SetChildIndex(Me.buttonExaminar, 0)
			Me.Controls.SetChildIndex(Me.labelCarpeta, 0)
			Me.Controls.SetChildIndex(Me.butonAlmacenar, 0)
			Me.Controls.SetChildIndex(Me.radioPDF, 0)
			Me.Controls.SetChildIndex(Me.radioRTF, 0)
			Me.Controls.SetChildIndex(Me.buttonCancelar, 0)
			Me.ResumeLayout(False)

		End Sub

	End Class
End Namespace
