<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormGeneracionAutomatica
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents dtFechaFinal As Gui.Forms.WinDateTimePicker
    Friend WithEvents labelFechaFinal As Gui.Forms.WinLabel
    Friend WithEvents dtFechaInicial As Gui.Forms.WinDateTimePicker
    Friend WithEvents labelFechaInicial As Gui.Forms.WinLabel
    Friend WithEvents panelBotones As Gui.Forms.WinRoundPanel
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonAceptar As Gui.Forms.WinButton
    Friend WithEvents labelGenerar As Gui.Forms.WinLabel
    Friend WithEvents dtFechaResumen As Gui.Forms.WinDateTimePicker
    Friend WithEvents radioDomiciliaciones As Gui.Forms.WinRadioButton
    Friend WithEvents radioMinutas As Gui.Forms.WinRadioButton
    
    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dtFechaResumen = New Gui.Forms.WinDateTimePicker()
        Me.labelGenerar = New Gui.Forms.WinLabel()
        Me.dtFechaFinal = New Gui.Forms.WinDateTimePicker()
        Me.labelFechaFinal = New Gui.Forms.WinLabel()
        Me.dtFechaInicial = New Gui.Forms.WinDateTimePicker()
        Me.labelFechaInicial = New Gui.Forms.WinLabel()
        Me.panelBotones = New Gui.Forms.WinRoundPanel()
        Me.buttonCancelar = New Gui.Forms.WinButton()
        Me.buttonAceptar = New Gui.Forms.WinButton()
        Me.radioDomiciliaciones = New Gui.Forms.WinRadioButton()
        Me.radioMinutas = New Gui.Forms.WinRadioButton()
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'dtFechaResumen
        '
        Me.dtFechaResumen.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtFechaResumen.CurrentEditionMode = Gui.EditionModes.None
        Me.dtFechaResumen.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFechaResumen.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFechaResumen.Location = New System.Drawing.Point(336, 16)
        Me.dtFechaResumen.Name = "dtFechaResumen"
        Me.dtFechaResumen.Size = New System.Drawing.Size(96, 24)
        Me.dtFechaResumen.TabIndex = 258
        Me.dtFechaResumen.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'labelGenerar
        '
        Me.labelGenerar.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelGenerar.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelGenerar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelGenerar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelGenerar.Location = New System.Drawing.Point(16, 16)
        Me.labelGenerar.Multiline = True
        Me.labelGenerar.Name = "labelGenerar"
        Me.labelGenerar.ReadOnly = True
        Me.labelGenerar.ResourceKeyForTooltip = Nothing
        Me.labelGenerar.Size = New System.Drawing.Size(320, 24)
        Me.labelGenerar.TabIndex = 259
        Me.labelGenerar.TabStop = False
        Me.labelGenerar.Text = "Generar liquidaciones provisionales con fecha de"
        '
        'dtFechaFinal
        '
        Me.dtFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtFechaFinal.CurrentEditionMode = Gui.EditionModes.None
        Me.dtFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFechaFinal.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFechaFinal.Location = New System.Drawing.Point(336, 80)
        Me.dtFechaFinal.Name = "dtFechaFinal"
        Me.dtFechaFinal.Size = New System.Drawing.Size(96, 24)
        Me.dtFechaFinal.TabIndex = 261
        Me.dtFechaFinal.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'labelFechaFinal
        '
        Me.labelFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaFinal.Location = New System.Drawing.Point(248, 80)
        Me.labelFechaFinal.Multiline = True
        Me.labelFechaFinal.Name = "labelFechaFinal"
        Me.labelFechaFinal.ReadOnly = True
        Me.labelFechaFinal.ResourceKeyForTooltip = Nothing
        Me.labelFechaFinal.Size = New System.Drawing.Size(104, 24)
        Me.labelFechaFinal.TabIndex = 260
        Me.labelFechaFinal.TabStop = False
        Me.labelFechaFinal.Text = "F. Final:"
        '
        'dtFechaInicial
        '
        Me.dtFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtFechaInicial.CurrentEditionMode = Gui.EditionModes.None
        Me.dtFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFechaInicial.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFechaInicial.Location = New System.Drawing.Point(336, 56)
        Me.dtFechaInicial.Name = "dtFechaInicial"
        Me.dtFechaInicial.Size = New System.Drawing.Size(96, 24)
        Me.dtFechaInicial.TabIndex = 259
        Me.dtFechaInicial.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'labelFechaInicial
        '
        Me.labelFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaInicial.Location = New System.Drawing.Point(248, 56)
        Me.labelFechaInicial.Multiline = True
        Me.labelFechaInicial.Name = "labelFechaInicial"
        Me.labelFechaInicial.ReadOnly = True
        Me.labelFechaInicial.ResourceKeyForTooltip = Nothing
        Me.labelFechaInicial.Size = New System.Drawing.Size(88, 24)
        Me.labelFechaInicial.TabIndex = 258
        Me.labelFechaInicial.TabStop = False
        Me.labelFechaInicial.Text = "F. Inicial:"
        '
        'panelBotones
        '
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Controls.Add(Me.buttonAceptar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(256, 112)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(168, 35)
        Me.panelBotones.TabIndex = 262
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(88, 7)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(73, 24)
        Me.buttonCancelar.TabIndex = 1
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonAceptar
        '
        Me.buttonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAceptar.Location = New System.Drawing.Point(7, 7)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.ResourceKeyForBgImage = Nothing
        Me.buttonAceptar.ResourceKeyForTooltip = Nothing
        Me.buttonAceptar.Size = New System.Drawing.Size(73, 24)
        Me.buttonAceptar.TabIndex = 0
        Me.buttonAceptar.Text = "Aceptar"
        '
        'radioDomiciliaciones
        '
        Me.radioDomiciliaciones.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioDomiciliaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioDomiciliaciones.Location = New System.Drawing.Point(16, 80)
        Me.radioDomiciliaciones.Name = "radioDomiciliaciones"
        Me.radioDomiciliaciones.ResourceKeyForTooltip = Nothing
        Me.radioDomiciliaciones.Size = New System.Drawing.Size(224, 16)
        Me.radioDomiciliaciones.TabIndex = 264
        Me.radioDomiciliaciones.Text = "Para efectos domiciliados entre"
        Me.radioDomiciliaciones.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'radioMinutas
        '
        Me.radioMinutas.Checked = True
        Me.radioMinutas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioMinutas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioMinutas.Location = New System.Drawing.Point(16, 56)
        Me.radioMinutas.Name = "radioMinutas"
        Me.radioMinutas.ResourceKeyForTooltip = Nothing
        Me.radioMinutas.Size = New System.Drawing.Size(224, 16)
        Me.radioMinutas.TabIndex = 263
        Me.radioMinutas.TabStop = True
        Me.radioMinutas.Text = "Para minutas cobradas entre"
        Me.radioMinutas.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'FormGeneracionAutomatica
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(456, 158)
        Me.Controls.Add(Me.dtFechaFinal)
        Me.Controls.Add(Me.dtFechaInicial)
        Me.Controls.Add(Me.radioDomiciliaciones)
        Me.Controls.Add(Me.radioMinutas)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.labelGenerar)
        Me.Controls.Add(Me.dtFechaResumen)
        Me.Controls.Add(Me.labelFechaFinal)
        Me.Controls.Add(Me.labelFechaInicial)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormGeneracionAutomatica"
        Me.Text = "Generacion Automatica Liquidaciones Provisonales"
        Me.Controls.SetChildIndex(Me.labelFechaInicial, 0)
        Me.Controls.SetChildIndex(Me.labelFechaFinal, 0)
        Me.Controls.SetChildIndex(Me.dtFechaResumen, 0)
        Me.Controls.SetChildIndex(Me.labelGenerar, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.radioMinutas, 0)
        Me.Controls.SetChildIndex(Me.radioDomiciliaciones, 0)
        Me.Controls.SetChildIndex(Me.dtFechaInicial, 0)
        Me.Controls.SetChildIndex(Me.dtFechaFinal, 0)
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
