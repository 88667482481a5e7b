Partial Class wizardAutorESS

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

    Friend WithEvents labelAutor As Gui.Forms.WinLabel
    Friend WithEvents labelTipoAutor As Gui.Forms.WinLabel
    Friend WithEvents comboTipoAutor As Gui.Forms.WinComboBox
    Friend WithEvents textNombreAutor As Gui.Forms.WinTextBox

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.labelAutor = New Gui.Forms.WinLabel
        Me.labelTipoAutor = New Gui.Forms.WinLabel
        Me.comboTipoAutor = New Gui.Forms.WinComboBox
        Me.textNombreAutor = New Gui.Forms.WinTextBox
        Me.SuspendLayout()
        '
        'labelAutor
        '
        Me.labelAutor.AllowChangeColor = False
        Me.labelAutor.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelAutor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAutor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelAutor.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelAutor.Location = New System.Drawing.Point(24, 32)
        Me.labelAutor.Multiline = True
        Me.labelAutor.Name = "labelAutor"
        Me.labelAutor.ReadOnly = True
        Me.labelAutor.ResourceKeyForTooltip = Nothing
        Me.labelAutor.Size = New System.Drawing.Size(96, 20)
        Me.labelAutor.TabIndex = 0
        Me.labelAutor.TabStop = False
        Me.labelAutor.Text = "Nombre Autor:"
        '
        'labelTipoAutor
        '
        Me.labelTipoAutor.AllowChangeColor = False
        Me.labelTipoAutor.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelTipoAutor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipoAutor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTipoAutor.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelTipoAutor.Location = New System.Drawing.Point(24, 80)
        Me.labelTipoAutor.Multiline = True
        Me.labelTipoAutor.Name = "labelTipoAutor"
        Me.labelTipoAutor.ReadOnly = True
        Me.labelTipoAutor.ResourceKeyForTooltip = Nothing
        Me.labelTipoAutor.Size = New System.Drawing.Size(96, 20)
        Me.labelTipoAutor.TabIndex = 2
        Me.labelTipoAutor.TabStop = False
        Me.labelTipoAutor.Text = "Tipo Autor:"
        '
        'comboTipoAutor
        '
        Me.comboTipoAutor.AllowChangeColor = False
        Me.comboTipoAutor.AutoComplete = False
        Me.comboTipoAutor.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboTipoAutor.DisplayMember = Nothing
        Me.comboTipoAutor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTipoAutor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTipoAutor.Location = New System.Drawing.Point(120, 80)
        Me.comboTipoAutor.Name = "comboTipoAutor"
        Me.comboTipoAutor.ResourceKeyForTooltip = Nothing
        Me.comboTipoAutor.Size = New System.Drawing.Size(216, 24)
        Me.comboTipoAutor.TabIndex = 3
        Me.comboTipoAutor.ValueMember = Nothing
        '
        'textNombreAutor
        '
        Me.textNombreAutor.AllowChangeColor = False
        Me.textNombreAutor.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textNombreAutor.DecimalNumber = 0.0R
        Me.textNombreAutor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textNombreAutor.Location = New System.Drawing.Point(120, 32)
        Me.textNombreAutor.Name = "textNombreAutor"
        Me.textNombreAutor.NumberOfDecimalDigits = 2
        Me.textNombreAutor.ResourceKeyForTooltip = Nothing
        Me.textNombreAutor.Size = New System.Drawing.Size(360, 24)
        Me.textNombreAutor.StoreDecimalNumber = False
        Me.textNombreAutor.TabIndex = 1
        Me.textNombreAutor.Text = ""
        '
        'wizardAutorESS
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.Controls.Add(Me.textNombreAutor)
        Me.Controls.Add(Me.comboTipoAutor)
        Me.Controls.Add(Me.labelTipoAutor)
        Me.Controls.Add(Me.labelAutor)
        Me.Name = "wizardAutorESS"
        Me.Size = New System.Drawing.Size(736, 216)
        Me.ResumeLayout(False)

    End Sub

End Class
