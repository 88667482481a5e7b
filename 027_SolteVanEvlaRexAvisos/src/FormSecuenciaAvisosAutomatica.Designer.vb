Partial Class FormSecuenciaAvisosAutomatica

#Region " Código generado por el Diseñador de Windows Forms "

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Requerido por el Diseñador de Windows Forms
	Private components As System.ComponentModel.IContainer

       Friend WithEvents dtFechaPartida As Gui.Forms.WinDateTimePicker
       Friend WithEvents labelPeriodo As Gui.Forms.WinLabel
       Friend WithEvents textboxNumeroDias As Gui.Forms.WinTextBox
       Public WithEvents WinRadioButtonEncargante As Gui.Forms.WinRadioButton
       Public WithEvents WinRadioButtonColegiado As Gui.Forms.WinRadioButton
       Friend WithEvents dtFechaHasta As Gui.Forms.WinDateTimePicker
       Friend WithEvents labelFechaInicial As Gui.Forms.WinLabel
       Friend WithEvents LabelFechaFinal As Gui.Forms.WinLabel
	Friend WithEvents groupPara As Gui.Forms.WinGroupBox
	Friend WithEvents groupTipoAvisos As Gui.Forms.WinGroupBox
	Friend WithEvents groupFechas As Gui.Forms.WinGroupBox
	Public WithEvents RadioPrimerAviso As Gui.Forms.WinRadioButton
	Public WithEvents radioSegundoAviso As Gui.Forms.WinRadioButton
	Public WithEvents radioTercerAviso As Gui.Forms.WinRadioButton
	'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
	'Puede modificarse utilizando el Diseñador de Windows Forms.
	'No lo modifique con el editor de código.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.dtFechaPartida = New Gui.Forms.WinDateTimePicker
		Me.labelFechaInicial = New Gui.Forms.WinLabel
		Me.labelPeriodo = New Gui.Forms.WinLabel
		Me.textboxNumeroDias = New Gui.Forms.WinTextBox
		Me.WinRadioButtonEncargante = New Gui.Forms.WinRadioButton
		Me.WinRadioButtonColegiado = New Gui.Forms.WinRadioButton
		Me.dtFechaHasta = New Gui.Forms.WinDateTimePicker
		Me.LabelFechaFinal = New Gui.Forms.WinLabel
		Me.groupPara = New Gui.Forms.WinGroupBox
		Me.groupTipoAvisos = New Gui.Forms.WinGroupBox
		Me.radioTercerAviso = New Gui.Forms.WinRadioButton
		Me.radioSegundoAviso = New Gui.Forms.WinRadioButton
		Me.RadioPrimerAviso = New Gui.Forms.WinRadioButton
		Me.groupFechas = New Gui.Forms.WinGroupBox
		Me.groupPara.SuspendLayout()
		Me.groupTipoAvisos.SuspendLayout()
		Me.groupFechas.SuspendLayout()
		Me.SuspendLayout()
		'
		'dtFechaPartida
		'
		Me.dtFechaPartida.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
		Me.dtFechaPartida.CurrentEditionMode = Gui.EditionModes.NotMandatory
		Me.dtFechaPartida.Font = New System.Drawing.Font("Tahoma", 10.0!)
		Me.dtFechaPartida.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
		Me.dtFechaPartida.Location = New System.Drawing.Point(72, 32)
		Me.dtFechaPartida.Name = "dtFechaPartida"
		Me.dtFechaPartida.Size = New System.Drawing.Size(96, 24)
		Me.dtFechaPartida.TabIndex = 5
		Me.dtFechaPartida.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
		'
		'labelFechaInicial
		'
		Me.labelFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
		Me.labelFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.labelFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
		Me.labelFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
		Me.labelFechaInicial.Location = New System.Drawing.Point(8, 32)
		Me.labelFechaInicial.Multiline = True
		Me.labelFechaInicial.Name = "labelFechaInicial"
		Me.labelFechaInicial.ReadOnly = True
		Me.labelFechaInicial.ResourceKeyForTooltip = Nothing
		Me.labelFechaInicial.Size = New System.Drawing.Size(64, 24)
		Me.labelFechaInicial.TabIndex = 271
		Me.labelFechaInicial.TabStop = False
		Me.labelFechaInicial.Text = "Fecha Desde:"
		'
		'labelPeriodo
		'
		Me.labelPeriodo.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
		Me.labelPeriodo.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.labelPeriodo.Font = New System.Drawing.Font("Tahoma", 10.0!)
		Me.labelPeriodo.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
		Me.labelPeriodo.Location = New System.Drawing.Point(8, 64)
		Me.labelPeriodo.Multiline = True
		Me.labelPeriodo.Name = "labelPeriodo"
		Me.labelPeriodo.ReadOnly = True
		Me.labelPeriodo.ResourceKeyForTooltip = Nothing
		Me.labelPeriodo.Size = New System.Drawing.Size(56, 24)
		Me.labelPeriodo.TabIndex = 274
		Me.labelPeriodo.TabStop = False
		Me.labelPeriodo.Text = "Período:"
		'
		'textboxNumeroDias
		'
		Me.textboxNumeroDias.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
		Me.textboxNumeroDias.CurrentEditionMode = Gui.EditionModes.NotMandatory
		Me.textboxNumeroDias.DecimalNumber = 0
		Me.textboxNumeroDias.Font = New System.Drawing.Font("Tahoma", 10.0!)
		Me.textboxNumeroDias.Location = New System.Drawing.Point(72, 64)
		Me.textboxNumeroDias.Name = "textboxNumeroDias"
		Me.textboxNumeroDias.NumberOfDecimalDigits = 0
		Me.textboxNumeroDias.ResourceKeyForTooltip = Nothing
		Me.textboxNumeroDias.Size = New System.Drawing.Size(48, 24)
		Me.textboxNumeroDias.StoreDecimalNumber = True
		Me.textboxNumeroDias.TabIndex = 7
		Me.textboxNumeroDias.Text = ""
		'
		'WinRadioButtonEncargante
		'
		Me.WinRadioButtonEncargante.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.WinRadioButtonEncargante.Font = New System.Drawing.Font("Tahoma", 10.0!)
		Me.WinRadioButtonEncargante.Location = New System.Drawing.Point(184, 16)
		Me.WinRadioButtonEncargante.Name = "WinRadioButtonEncargante"
		Me.WinRadioButtonEncargante.ResourceKeyForTooltip = Nothing
		Me.WinRadioButtonEncargante.Size = New System.Drawing.Size(96, 23)
		Me.WinRadioButtonEncargante.TabIndex = 1
		Me.WinRadioButtonEncargante.Text = "Encargantes"
		'
		'WinRadioButtonColegiado
		'
		Me.WinRadioButtonColegiado.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
		Me.WinRadioButtonColegiado.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.WinRadioButtonColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
		Me.WinRadioButtonColegiado.Location = New System.Drawing.Point(64, 16)
		Me.WinRadioButtonColegiado.Name = "WinRadioButtonColegiado"
		Me.WinRadioButtonColegiado.ResourceKeyForTooltip = Nothing
		Me.WinRadioButtonColegiado.Size = New System.Drawing.Size(96, 23)
		Me.WinRadioButtonColegiado.TabIndex = 0
		Me.WinRadioButtonColegiado.Text = "Colegiados"
		'
		'dtFechaHasta
		'
		Me.dtFechaHasta.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
		Me.dtFechaHasta.CurrentEditionMode = Gui.EditionModes.NotMandatory
		Me.dtFechaHasta.Font = New System.Drawing.Font("Tahoma", 10.0!)
		Me.dtFechaHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
		Me.dtFechaHasta.Location = New System.Drawing.Point(240, 32)
		Me.dtFechaHasta.Name = "dtFechaHasta"
		Me.dtFechaHasta.Size = New System.Drawing.Size(96, 24)
		Me.dtFechaHasta.TabIndex = 6
		Me.dtFechaHasta.Value = New Date(2004, 4, 22, 0, 0, 0, 0)
		'
		'LabelFechaFinal
		'
		Me.LabelFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
		Me.LabelFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.LabelFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
		Me.LabelFechaFinal.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
		Me.LabelFechaFinal.Location = New System.Drawing.Point(184, 32)
		Me.LabelFechaFinal.Multiline = True
		Me.LabelFechaFinal.Name = "LabelFechaFinal"
		Me.LabelFechaFinal.ReadOnly = True
		Me.LabelFechaFinal.ResourceKeyForTooltip = Nothing
		Me.LabelFechaFinal.Size = New System.Drawing.Size(56, 24)
		Me.LabelFechaFinal.TabIndex = 278
		Me.LabelFechaFinal.TabStop = False
		Me.LabelFechaFinal.Text = "Fecha Hasta:"
		'
		'groupPara
		'
		Me.groupPara.Controls.Add(Me.WinRadioButtonEncargante)
		Me.groupPara.Controls.Add(Me.WinRadioButtonColegiado)
		Me.groupPara.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.groupPara.Font = New System.Drawing.Font("Tahoma", 10.0!)
		Me.groupPara.Location = New System.Drawing.Point(24, 8)
		Me.groupPara.Name = "groupPara"
		Me.groupPara.Size = New System.Drawing.Size(344, 48)
		Me.groupPara.TabIndex = 285
		Me.groupPara.TabStop = False
		Me.groupPara.text = "Para"
		'
		'groupTipoAvisos
		'
		Me.groupTipoAvisos.Controls.Add(Me.radioTercerAviso)
		Me.groupTipoAvisos.Controls.Add(Me.radioSegundoAviso)
		Me.groupTipoAvisos.Controls.Add(Me.RadioPrimerAviso)
		Me.groupTipoAvisos.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.groupTipoAvisos.Font = New System.Drawing.Font("Tahoma", 10.0!)
		Me.groupTipoAvisos.Location = New System.Drawing.Point(24, 64)
		Me.groupTipoAvisos.Name = "groupTipoAvisos"
		Me.groupTipoAvisos.Size = New System.Drawing.Size(344, 48)
		Me.groupTipoAvisos.TabIndex = 286
		Me.groupTipoAvisos.TabStop = False
		Me.groupTipoAvisos.text = "Generar"
		'
		'radioTercerAviso
		'
		Me.radioTercerAviso.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
		Me.radioTercerAviso.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.radioTercerAviso.Font = New System.Drawing.Font("Tahoma", 10.0!)
		Me.radioTercerAviso.Location = New System.Drawing.Point(240, 16)
		Me.radioTercerAviso.Name = "radioTercerAviso"
		Me.radioTercerAviso.ResourceKeyForTooltip = Nothing
		Me.radioTercerAviso.Size = New System.Drawing.Size(96, 23)
		Me.radioTercerAviso.TabIndex = 4
		Me.radioTercerAviso.Text = "3º Aviso"
		'
		'radioSegundoAviso
		'
		Me.radioSegundoAviso.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
		Me.radioSegundoAviso.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.radioSegundoAviso.Font = New System.Drawing.Font("Tahoma", 10.0!)
		Me.radioSegundoAviso.Location = New System.Drawing.Point(128, 16)
		Me.radioSegundoAviso.Name = "radioSegundoAviso"
		Me.radioSegundoAviso.ResourceKeyForTooltip = Nothing
		Me.radioSegundoAviso.Size = New System.Drawing.Size(96, 23)
		Me.radioSegundoAviso.TabIndex = 3
		Me.radioSegundoAviso.Text = "2º Aviso"
		'
		'RadioPrimerAviso
		'
		Me.RadioPrimerAviso.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
		Me.RadioPrimerAviso.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.RadioPrimerAviso.Font = New System.Drawing.Font("Tahoma", 10.0!)
		Me.RadioPrimerAviso.Location = New System.Drawing.Point(16, 16)
		Me.RadioPrimerAviso.Name = "RadioPrimerAviso"
		Me.RadioPrimerAviso.ResourceKeyForTooltip = Nothing
		Me.RadioPrimerAviso.Size = New System.Drawing.Size(96, 23)
		Me.RadioPrimerAviso.TabIndex = 2
		Me.RadioPrimerAviso.Text = "1º Aviso"
		'
		'groupFechas
		'
		Me.groupFechas.Controls.Add(Me.dtFechaPartida)
		Me.groupFechas.Controls.Add(Me.labelFechaInicial)
		Me.groupFechas.Controls.Add(Me.dtFechaHasta)
		Me.groupFechas.Controls.Add(Me.LabelFechaFinal)
		Me.groupFechas.Controls.Add(Me.textboxNumeroDias)
		Me.groupFechas.Controls.Add(Me.labelPeriodo)
		Me.groupFechas.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.groupFechas.Font = New System.Drawing.Font("Tahoma", 10.0!)
		Me.groupFechas.Location = New System.Drawing.Point(24, 120)
		Me.groupFechas.Name = "groupFechas"
		Me.groupFechas.Size = New System.Drawing.Size(344, 96)
		Me.groupFechas.TabIndex = 287
		Me.groupFechas.TabStop = False
		Me.groupFechas.text = "Para Aportaciones generadas entre:"
		'
		'FormSecuenciaAvisosAutomatica
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(554, 312)
		Me.Controls.Add(Me.groupFechas)
		Me.Controls.Add(Me.groupTipoAvisos)
		Me.Controls.Add(Me.groupPara)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FormSecuenciaAvisosAutomatica"
		Me.Text = "Generación Autómatica Avisos"
		Me.Controls.SetChildIndex(Me.groupPara, 0)
		Me.Controls.SetChildIndex(Me.groupTipoAvisos, 0)
		Me.Controls.SetChildIndex(Me.groupFechas, 0)
		Me.groupPara.ResumeLayout(False)
		Me.groupTipoAvisos.ResumeLayout(False)
		Me.groupFechas.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

#End Region

End Class
