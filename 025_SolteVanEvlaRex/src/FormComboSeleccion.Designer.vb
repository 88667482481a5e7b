Partial Class FormComboSeleccion
    Inherits Gui.Forms.WinForm

    ' Clean up any resources being used.
    '
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents dtPickerFecha As Gui.Forms.WinDateTimePicker
    Friend WithEvents labelComboSeleccion As Gui.Forms.WinLabel
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonAceptar As Gui.Forms.WinButton
    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents ComboSeleccion As Gui.Forms.WinComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.labelComboSeleccion = New Gui.Forms.WinLabel
        Me.ComboSeleccion = New Gui.Forms.WinComboBox
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo
        Me.dtPickerFecha = New Gui.Forms.WinDateTimePicker
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'labelComboSeleccion
        '
        Me.labelComboSeleccion.AllowChangeColor = False
        Me.labelComboSeleccion.BackColor = System.Drawing.SystemColors.Window
        Me.labelComboSeleccion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelComboSeleccion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelComboSeleccion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelComboSeleccion.Location = New System.Drawing.Point(32, 20)
        Me.labelComboSeleccion.Multiline = True
        Me.labelComboSeleccion.Name = "labelComboSeleccion"
        Me.labelComboSeleccion.ReadOnly = True
        Me.labelComboSeleccion.ResourceKeyForTooltip = Nothing
        Me.labelComboSeleccion.Size = New System.Drawing.Size(100, 20)
        Me.labelComboSeleccion.TabIndex = 16
        Me.labelComboSeleccion.TabStop = False
        Me.labelComboSeleccion.Text = "Tipo"
        '
        'ComboSeleccion
        '
        Me.ComboSeleccion.AllowChangeColor = False
        Me.ComboSeleccion.AutoComplete = False
        Me.ComboSeleccion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboSeleccion.DisplayMember = Nothing
        Me.ComboSeleccion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSeleccion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboSeleccion.Location = New System.Drawing.Point(136, 16)
        Me.ComboSeleccion.Name = "ComboSeleccion"
        Me.ComboSeleccion.ResourceKeyForTooltip = Nothing
        Me.ComboSeleccion.Size = New System.Drawing.Size(520, 24)
        Me.ComboSeleccion.TabIndex = 1
        Me.ComboSeleccion.ValueMember = Nothing
        '
        'buttonCancelar
        '
        Me.buttonCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(85, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(69, 25)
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
        Me.buttonAceptar.Size = New System.Drawing.Size(71, 25)
        Me.buttonAceptar.TabIndex = 17
        Me.buttonAceptar.Text = "Aceptar"
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.buttonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.buttonAceptar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(483, 58)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(161, 40)
        Me.WinRoundPanel1.TabIndex = 19
        '
        'dtPickerFecha
        '
        Me.dtPickerFecha.AllowChangeColor = False
        Me.dtPickerFecha.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtPickerFecha.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtPickerFecha.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtPickerFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPickerFecha.Location = New System.Drawing.Point(90, 16)
        Me.dtPickerFecha.Name = "dtPickerFecha"
        Me.dtPickerFecha.Size = New System.Drawing.Size(130, 23)
        Me.dtPickerFecha.TabIndex = 21
        Me.dtPickerFecha.Visible = False
        '
        'FormComboSeleccion
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(681, 110)
        Me.Controls.Add(Me.dtPickerFecha)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.ComboSeleccion)
        Me.Controls.Add(Me.labelComboSeleccion)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormComboSeleccion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Selección"
        Me.Controls.SetChildIndex(Me.labelComboSeleccion, 0)
        Me.Controls.SetChildIndex(Me.ComboSeleccion, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.dtPickerFecha, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
