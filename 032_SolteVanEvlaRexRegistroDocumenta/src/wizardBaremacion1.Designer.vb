Partial Class wizardBaremacion1
    Inherits Gui.Forms.WinUserControl


    Friend WithEvents labelTipoBaremacion As Gui.Forms.WinLabel
    Friend WithEvents textboxDocumentoCodigo As Gui.Forms.WinTextBox
    Friend WithEvents labelDocumentoCodigo As Gui.Forms.WinLabel
    Friend WithEvents radioNormal As Gui.Forms.WinRadioButton
    Friend WithEvents radioDireccion As Gui.Forms.WinRadioButton
    Friend WithEvents radioReformadoBasico As Gui.Forms.WinRadioButton
    Friend WithEvents radioReformadoEjecucion As Gui.Forms.WinRadioButton

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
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

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.labelTipoBaremacion = New Gui.Forms.WinLabel
        Me.textboxDocumentoCodigo = New Gui.Forms.WinTextBox
        Me.labelDocumentoCodigo = New Gui.Forms.WinLabel
        Me.radioNormal = New Gui.Forms.WinRadioButton
        Me.radioDireccion = New Gui.Forms.WinRadioButton
        Me.radioReformadoBasico = New Gui.Forms.WinRadioButton
        Me.radioReformadoEjecucion = New Gui.Forms.WinRadioButton
        Me.SuspendLayout()
        '
        'labelTipoBaremacion
        '
        Me.labelTipoBaremacion.AllowChangeColor = False
        Me.labelTipoBaremacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelTipoBaremacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipoBaremacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTipoBaremacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTipoBaremacion.Location = New System.Drawing.Point(16, 64)
        Me.labelTipoBaremacion.Multiline = True
        Me.labelTipoBaremacion.Name = "labelTipoBaremacion"
        Me.labelTipoBaremacion.ReadOnly = True
        Me.labelTipoBaremacion.ResourceKeyForTooltip = Nothing
        Me.labelTipoBaremacion.Size = New System.Drawing.Size(138, 24)
        Me.labelTipoBaremacion.TabIndex = 3
        Me.labelTipoBaremacion.TabStop = False
        Me.labelTipoBaremacion.Text = "Tipo de Baremacion"
        '
        'textboxDocumentoCodigo
        '
        Me.textboxDocumentoCodigo.AllowChangeColor = False
        Me.textboxDocumentoCodigo.CurrentEditionMode = CType(1, Gui.EditionModes)
        Me.textboxDocumentoCodigo.DecimalNumber = 0.0R
        Me.textboxDocumentoCodigo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxDocumentoCodigo.Location = New System.Drawing.Point(96, 24)
        Me.textboxDocumentoCodigo.Name = "textboxDocumentoCodigo"
        Me.textboxDocumentoCodigo.NumberOfDecimalDigits = 2
        Me.textboxDocumentoCodigo.ResourceKeyForTooltip = Nothing
        Me.textboxDocumentoCodigo.Size = New System.Drawing.Size(96, 24)
        Me.textboxDocumentoCodigo.StoreDecimalNumber = False
        Me.textboxDocumentoCodigo.TabIndex = 216
        Me.textboxDocumentoCodigo.Text = ""
        '
        'labelDocumentoCodigo
        '
        Me.labelDocumentoCodigo.AllowChangeColor = False
        Me.labelDocumentoCodigo.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelDocumentoCodigo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDocumentoCodigo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDocumentoCodigo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDocumentoCodigo.Location = New System.Drawing.Point(16, 24)
        Me.labelDocumentoCodigo.Multiline = True
        Me.labelDocumentoCodigo.Name = "labelDocumentoCodigo"
        Me.labelDocumentoCodigo.ReadOnly = True
        Me.labelDocumentoCodigo.ResourceKeyForTooltip = Nothing
        Me.labelDocumentoCodigo.Size = New System.Drawing.Size(80, 24)
        Me.labelDocumentoCodigo.TabIndex = 217
        Me.labelDocumentoCodigo.TabStop = False
        Me.labelDocumentoCodigo.Text = "Documento:"
        '
        'radioNormal
        '
        Me.radioNormal.Checked = True
        Me.radioNormal.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioNormal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioNormal.Location = New System.Drawing.Point(24, 96)
        Me.radioNormal.Name = "radioNormal"
        Me.radioNormal.ResourceKeyForTooltip = Nothing
        Me.radioNormal.Size = New System.Drawing.Size(216, 24)
        Me.radioNormal.TabIndex = 218
        Me.radioNormal.TabStop = True
        Me.radioNormal.Text = "Normal"
        '
        'radioDireccion
        '
        Me.radioDireccion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioDireccion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioDireccion.Location = New System.Drawing.Point(24, 120)
        Me.radioDireccion.Name = "radioDireccion"
        Me.radioDireccion.ResourceKeyForTooltip = Nothing
        Me.radioDireccion.Size = New System.Drawing.Size(216, 24)
        Me.radioDireccion.TabIndex = 219
        Me.radioDireccion.Text = "Dirección"
        '
        'radioReformadoBasico
        '
        Me.radioReformadoBasico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioReformadoBasico.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioReformadoBasico.Location = New System.Drawing.Point(24, 144)
        Me.radioReformadoBasico.Name = "radioReformadoBasico"
        Me.radioReformadoBasico.ResourceKeyForTooltip = Nothing
        Me.radioReformadoBasico.Size = New System.Drawing.Size(312, 24)
        Me.radioReformadoBasico.TabIndex = 221
        Me.radioReformadoBasico.Text = "Modificación Básico"
        Me.radioReformadoBasico.Visible = False
        '
        'radioReformadoEjecucion
        '
        Me.radioReformadoEjecucion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioReformadoEjecucion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioReformadoEjecucion.Location = New System.Drawing.Point(24, 168)
        Me.radioReformadoEjecucion.Name = "radioReformadoEjecucion"
        Me.radioReformadoEjecucion.ResourceKeyForTooltip = Nothing
        Me.radioReformadoEjecucion.Size = New System.Drawing.Size(296, 24)
        Me.radioReformadoEjecucion.TabIndex = 222
        Me.radioReformadoEjecucion.Text = "Modificación Ejecución "
        Me.radioReformadoEjecucion.Visible = False
        '
        'wizardBaremacion1
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Controls.Add(Me.radioReformadoEjecucion)
        Me.Controls.Add(Me.radioReformadoBasico)
        Me.Controls.Add(Me.radioDireccion)
        Me.Controls.Add(Me.radioNormal)
        Me.Controls.Add(Me.labelDocumentoCodigo)
        Me.Controls.Add(Me.textboxDocumentoCodigo)
        Me.Controls.Add(Me.labelTipoBaremacion)
        Me.Name = "wizardBaremacion1"
        Me.Size = New System.Drawing.Size(408, 304)
        Me.ResumeLayout(False)

    End Sub

End Class
