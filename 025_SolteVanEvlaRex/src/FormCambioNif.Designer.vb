<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCambioNif
    Inherits Gui.Forms.WinForm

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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents WinLabelNif As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxNif As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelNuevoNif As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxNuevoNif As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelFechaAlta As Gui.Forms.WinLabel
    Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Friend WithEvents WinDateTimePickerFAlta As Gui.Forms.WinDateTimePicker

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Puede modificarse usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WinLabelNif = New Gui.Forms.WinLabel
        Me.WinTextBoxNif = New Gui.Forms.WinTextBox
        Me.WinLabelNuevoNif = New Gui.Forms.WinLabel
        Me.WinTextBoxNuevoNif = New Gui.Forms.WinTextBox
        Me.WinLabelFechaAlta = New Gui.Forms.WinLabel
        Me.WinDateTimePickerFAlta = New Gui.Forms.WinDateTimePicker
        Me.WinButtonAceptar = New Gui.Forms.WinButton
        Me.SuspendLayout()
        '
        'WinLabelNif
        '
        Me.WinLabelNif.AllowChangeColor = False
        Me.WinLabelNif.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelNif.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNif.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelNif.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelNif.Location = New System.Drawing.Point(76, 40)
        Me.WinLabelNif.Multiline = True
        Me.WinLabelNif.Name = "WinLabelNif"
        Me.WinLabelNif.ReadOnly = True
        Me.WinLabelNif.ResourceKeyForTooltip = Nothing
        Me.WinLabelNif.Size = New System.Drawing.Size(74, 20)
        Me.WinLabelNif.TabIndex = 1
        Me.WinLabelNif.TabStop = False
        Me.WinLabelNif.Text = "NIF"
        '
        'WinTextBoxNif
        '
        Me.WinTextBoxNif.AllowChangeColor = False
        Me.WinTextBoxNif.CurrentEditionMode = CType(1, Gui.EditionModes)
        Me.WinTextBoxNif.DecimalNumber = 0
        Me.WinTextBoxNif.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNif.Location = New System.Drawing.Point(171, 36)
        Me.WinTextBoxNif.MaxLength = 15
        Me.WinTextBoxNif.Name = "WinTextBoxNif"
        Me.WinTextBoxNif.NumberOfDecimalDigits = CType(2, Short)
        Me.WinTextBoxNif.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNif.Size = New System.Drawing.Size(130, 24)
        Me.WinTextBoxNif.StoreDecimalNumber = False
        Me.WinTextBoxNif.TabIndex = 2
        Me.WinTextBoxNif.Text = ""
        '
        'WinLabelNuevoNif
        '
        Me.WinLabelNuevoNif.AllowChangeColor = False
        Me.WinLabelNuevoNif.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelNuevoNif.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNuevoNif.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelNuevoNif.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelNuevoNif.Location = New System.Drawing.Point(76, 69)
        Me.WinLabelNuevoNif.Multiline = True
        Me.WinLabelNuevoNif.Name = "WinLabelNuevoNif"
        Me.WinLabelNuevoNif.ReadOnly = True
        Me.WinLabelNuevoNif.ResourceKeyForTooltip = Nothing
        Me.WinLabelNuevoNif.Size = New System.Drawing.Size(85, 20)
        Me.WinLabelNuevoNif.TabIndex = 3
        Me.WinLabelNuevoNif.TabStop = False
        Me.WinLabelNuevoNif.Text = "Nuevo NIF"
        '
        'WinTextBoxNuevoNif
        '
        Me.WinTextBoxNuevoNif.AllowChangeColor = False
        Me.WinTextBoxNuevoNif.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.WinTextBoxNuevoNif.DecimalNumber = 0
        Me.WinTextBoxNuevoNif.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNuevoNif.Location = New System.Drawing.Point(171, 65)
        Me.WinTextBoxNuevoNif.MaxLength = 15
        Me.WinTextBoxNuevoNif.Name = "WinTextBoxNuevoNif"
        Me.WinTextBoxNuevoNif.NumberOfDecimalDigits = CType(2, Short)
        Me.WinTextBoxNuevoNif.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNuevoNif.Size = New System.Drawing.Size(130, 24)
        Me.WinTextBoxNuevoNif.StoreDecimalNumber = False
        Me.WinTextBoxNuevoNif.TabIndex = 4
        Me.WinTextBoxNuevoNif.Text = ""
        '
        'WinLabelFechaAlta
        '
        Me.WinLabelFechaAlta.AllowChangeColor = False
        Me.WinLabelFechaAlta.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelFechaAlta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelFechaAlta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelFechaAlta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelFechaAlta.Location = New System.Drawing.Point(76, 99)
        Me.WinLabelFechaAlta.Multiline = True
        Me.WinLabelFechaAlta.Name = "WinLabelFechaAlta"
        Me.WinLabelFechaAlta.ReadOnly = True
        Me.WinLabelFechaAlta.ResourceKeyForTooltip = Nothing
        Me.WinLabelFechaAlta.Size = New System.Drawing.Size(85, 20)
        Me.WinLabelFechaAlta.TabIndex = 5
        Me.WinLabelFechaAlta.TabStop = False
        Me.WinLabelFechaAlta.Text = "Fecha Alta"
        '
        'WinDateTimePickerFAlta
        '
        Me.WinDateTimePickerFAlta.AllowChangeColor = False
        Me.WinDateTimePickerFAlta.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.WinDateTimePickerFAlta.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.WinDateTimePickerFAlta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFAlta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFAlta.Location = New System.Drawing.Point(171, 95)
        Me.WinDateTimePickerFAlta.Name = "WinDateTimePickerFAlta"
        Me.WinDateTimePickerFAlta.Size = New System.Drawing.Size(130, 24)
        Me.WinDateTimePickerFAlta.TabIndex = 6
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(130, 140)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(100, 25)
        Me.WinButtonAceptar.TabIndex = 7
        Me.WinButtonAceptar.Text = "Aceptar"
        '
        'FormCambioNif
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(374, 193)
        Me.Controls.Add(Me.WinButtonAceptar)
        Me.Controls.Add(Me.WinDateTimePickerFAlta)
        Me.Controls.Add(Me.WinLabelFechaAlta)
        Me.Controls.Add(Me.WinTextBoxNuevoNif)
        Me.Controls.Add(Me.WinLabelNuevoNif)
        Me.Controls.Add(Me.WinTextBoxNif)
        Me.Controls.Add(Me.WinLabelNif)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCambioNif"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FormCambioNif"
        Me.Controls.SetChildIndex(Me.WinLabelNif, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxNif, 0)
        Me.Controls.SetChildIndex(Me.WinLabelNuevoNif, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxNuevoNif, 0)
        Me.Controls.SetChildIndex(Me.WinLabelFechaAlta, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFAlta, 0)
        Me.Controls.SetChildIndex(Me.WinButtonAceptar, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
