Partial Class FormGeneracionFicheroContabilidad

#Region " Código generado por el Diseñador de Windows Forms "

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

    Friend WithEvents panelBotones As Gui.Forms.WinRoundPanel
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonAceptar As Gui.Forms.WinButton
    Friend WithEvents textboxEmpresa As Gui.Forms.WinTextBox
    Friend WithEvents textBoxEjercicio As Gui.Forms.WinTextBox
    Friend WithEvents labelEmpresa As Gui.Forms.WinLabel
    Friend WithEvents labelEjercicio As Gui.Forms.WinLabel

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.panelBotones = New Gui.Forms.WinRoundPanel
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.textboxEmpresa = New Gui.Forms.WinTextBox
        Me.textBoxEjercicio = New Gui.Forms.WinTextBox
        Me.labelEmpresa = New Gui.Forms.WinLabel
        Me.labelEjercicio = New Gui.Forms.WinLabel
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelBotones
        '
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Controls.Add(Me.buttonAceptar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(24, 88)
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
        'textboxEmpresa
        '
        Me.textboxEmpresa.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxEmpresa.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxEmpresa.DecimalNumber = 0.0R
        Me.textboxEmpresa.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxEmpresa.Location = New System.Drawing.Point(96, 56)
        Me.textboxEmpresa.Name = "textboxEmpresa"
        Me.textboxEmpresa.NumberOfDecimalDigits = 2
        Me.textboxEmpresa.ResourceKeyForTooltip = Nothing
        Me.textboxEmpresa.Size = New System.Drawing.Size(72, 24)
        Me.textboxEmpresa.StoreDecimalNumber = False
        Me.textboxEmpresa.TabIndex = 263
        Me.textboxEmpresa.Text = ""
        Me.textboxEmpresa.Visible = False
        '
        'textBoxEjercicio
        '
        Me.textBoxEjercicio.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textBoxEjercicio.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxEjercicio.DecimalNumber = 0.0R
        Me.textBoxEjercicio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxEjercicio.Location = New System.Drawing.Point(96, 24)
        Me.textBoxEjercicio.Name = "textBoxEjercicio"
        Me.textBoxEjercicio.NumberOfDecimalDigits = 2
        Me.textBoxEjercicio.ResourceKeyForTooltip = Nothing
        Me.textBoxEjercicio.Size = New System.Drawing.Size(72, 24)
        Me.textBoxEjercicio.StoreDecimalNumber = False
        Me.textBoxEjercicio.TabIndex = 264
        Me.textBoxEjercicio.Text = ""
        '
        'labelEmpresa
        '
        Me.labelEmpresa.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelEmpresa.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEmpresa.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEmpresa.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEmpresa.Location = New System.Drawing.Point(32, 56)
        Me.labelEmpresa.Multiline = True
        Me.labelEmpresa.Name = "labelEmpresa"
        Me.labelEmpresa.ReadOnly = True
        Me.labelEmpresa.ResourceKeyForTooltip = Nothing
        Me.labelEmpresa.Size = New System.Drawing.Size(64, 25)
        Me.labelEmpresa.TabIndex = 266
        Me.labelEmpresa.TabStop = False
        Me.labelEmpresa.Text = "Empresa"
        Me.labelEmpresa.Visible = False
        '
        'labelEjercicio
        '
        Me.labelEjercicio.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelEjercicio.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEjercicio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEjercicio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEjercicio.Location = New System.Drawing.Point(32, 24)
        Me.labelEjercicio.Multiline = True
        Me.labelEjercicio.Name = "labelEjercicio"
        Me.labelEjercicio.ReadOnly = True
        Me.labelEjercicio.ResourceKeyForTooltip = Nothing
        Me.labelEjercicio.Size = New System.Drawing.Size(64, 25)
        Me.labelEjercicio.TabIndex = 267
        Me.labelEjercicio.TabStop = False
        Me.labelEjercicio.Text = "Ejercicio"
        '
        'FormGeneracionFicheroContabilidad
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(232, 150)
        Me.Controls.Add(Me.labelEjercicio)
        Me.Controls.Add(Me.labelEmpresa)
        Me.Controls.Add(Me.textBoxEjercicio)
        Me.Controls.Add(Me.textboxEmpresa)
        Me.Controls.Add(Me.panelBotones)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormGeneracionFicheroContabilidad"
        Me.Text = "Fichero Contabilidad"
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.textboxEmpresa, 0)
        Me.Controls.SetChildIndex(Me.textBoxEjercicio, 0)
        Me.Controls.SetChildIndex(Me.labelEmpresa, 0)
        Me.Controls.SetChildIndex(Me.labelEjercicio, 0)
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
