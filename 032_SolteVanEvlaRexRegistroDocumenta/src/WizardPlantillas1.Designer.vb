Partial Public Class WizardPlantillas1
    Inherits Gui.Forms.WinUserControl

    Friend WithEvents listBoxPlObligatorias As Gui.Forms.WinListBox
    Friend WithEvents labelPlantillasOpcionales As Gui.Forms.WinLabel
    Friend WithEvents labelPlantillasUsuario As Gui.Forms.WinLabel
    Friend WithEvents labelPlantillasObligatorias As Gui.Forms.WinLabel
    Friend WithEvents listBoxPlOpcionales As Gui.Forms.WinListBox
    Friend WithEvents buttonBuscar As Gui.Forms.WinButton
    Friend WithEvents labelDescripcionPaso1 As Gui.Forms.WinLabel
    Friend WithEvents buttonEliminar As Gui.Forms.WinButton
    Friend WithEvents listBoxPlantillasPropias As Gui.Forms.WinListBox

    Private Sub InitializeComponent()
        Me.buttonBuscar = New Gui.Forms.WinButton
        Me.labelDescripcionPaso1 = New Gui.Forms.WinLabel
        Me.labelPlantillasOpcionales = New Gui.Forms.WinLabel
        Me.labelPlantillasUsuario = New Gui.Forms.WinLabel
        Me.listBoxPlantillasPropias = New Gui.Forms.WinListBox
        Me.buttonEliminar = New Gui.Forms.WinButton
        Me.labelPlantillasObligatorias = New Gui.Forms.WinLabel
        Me.listBoxPlObligatorias = New Gui.Forms.WinListBox
        Me.listBoxPlOpcionales = New Gui.Forms.WinListBox
        Me.SuspendLayout()
        '
        'buttonBuscar
        '
        Me.buttonBuscar.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.buttonBuscar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonBuscar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonBuscar.Location = New System.Drawing.Point(8, 424)
        Me.buttonBuscar.Name = "buttonBuscar"
        Me.buttonBuscar.ResourceKeyForBgImage = Nothing
        Me.buttonBuscar.ResourceKeyForTooltip = Nothing
        Me.buttonBuscar.Size = New System.Drawing.Size(88, 24)
        Me.buttonBuscar.TabIndex = 3
        Me.buttonBuscar.Text = "Buscar..."
        '
        'labelDescripcionPaso1
        '
        Me.labelDescripcionPaso1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelDescripcionPaso1.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelDescripcionPaso1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDescripcionPaso1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDescripcionPaso1.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelDescripcionPaso1.Location = New System.Drawing.Point(8, 8)
        Me.labelDescripcionPaso1.Multiline = True
        Me.labelDescripcionPaso1.Name = "labelDescripcionPaso1"
        Me.labelDescripcionPaso1.ReadOnly = True
        Me.labelDescripcionPaso1.ResourceKeyForTooltip = Nothing
        Me.labelDescripcionPaso1.Size = New System.Drawing.Size(616, 24)
        Me.labelDescripcionPaso1.TabIndex = 4
        Me.labelDescripcionPaso1.TabStop = False
        Me.labelDescripcionPaso1.Text = "Seleccione las plantillas que quiere utilizar:"
        '
        'labelPlantillasOpcionales
        '
        Me.labelPlantillasOpcionales.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelPlantillasOpcionales.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelPlantillasOpcionales.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPlantillasOpcionales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPlantillasOpcionales.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelPlantillasOpcionales.Location = New System.Drawing.Point(8, 32)
        Me.labelPlantillasOpcionales.Multiline = True
        Me.labelPlantillasOpcionales.Name = "labelPlantillasOpcionales"
        Me.labelPlantillasOpcionales.ReadOnly = True
        Me.labelPlantillasOpcionales.ResourceKeyForTooltip = Nothing
        Me.labelPlantillasOpcionales.Size = New System.Drawing.Size(288, 24)
        Me.labelPlantillasOpcionales.TabIndex = 7
        Me.labelPlantillasOpcionales.TabStop = False
        Me.labelPlantillasOpcionales.Text = "Plantillas opcionales"
        '
        'labelPlantillasUsuario
        '
        Me.labelPlantillasUsuario.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelPlantillasUsuario.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelPlantillasUsuario.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPlantillasUsuario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPlantillasUsuario.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelPlantillasUsuario.Location = New System.Drawing.Point(8, 264)
        Me.labelPlantillasUsuario.Multiline = True
        Me.labelPlantillasUsuario.Name = "labelPlantillasUsuario"
        Me.labelPlantillasUsuario.ReadOnly = True
        Me.labelPlantillasUsuario.ResourceKeyForTooltip = Nothing
        Me.labelPlantillasUsuario.Size = New System.Drawing.Size(616, 24)
        Me.labelPlantillasUsuario.TabIndex = 8
        Me.labelPlantillasUsuario.TabStop = False
        Me.labelPlantillasUsuario.Text = "Plantillas del usuario"
        '
        'listBoxPlantillasPropias
        '
        Me.listBoxPlantillasPropias.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listBoxPlantillasPropias.CheckedList = False
        Me.listBoxPlantillasPropias.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.listBoxPlantillasPropias.ItemHeight = 16
        Me.listBoxPlantillasPropias.Location = New System.Drawing.Point(8, 288)
        Me.listBoxPlantillasPropias.Name = "listBoxPlantillasPropias"
        Me.listBoxPlantillasPropias.ResourceKeyForTooltip = Nothing
        Me.listBoxPlantillasPropias.Size = New System.Drawing.Size(616, 132)
        Me.listBoxPlantillasPropias.TabIndex = 9
        '
        'buttonEliminar
        '
        Me.buttonEliminar.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.buttonEliminar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonEliminar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonEliminar.Location = New System.Drawing.Point(104, 424)
        Me.buttonEliminar.Name = "buttonEliminar"
        Me.buttonEliminar.ResourceKeyForBgImage = Nothing
        Me.buttonEliminar.ResourceKeyForTooltip = Nothing
        Me.buttonEliminar.Size = New System.Drawing.Size(88, 24)
        Me.buttonEliminar.TabIndex = 10
        Me.buttonEliminar.Text = "Eliminar"
        '
        'labelPlantillasObligatorias
        '
        Me.labelPlantillasObligatorias.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelPlantillasObligatorias.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelPlantillasObligatorias.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPlantillasObligatorias.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPlantillasObligatorias.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelPlantillasObligatorias.Location = New System.Drawing.Point(320, 32)
        Me.labelPlantillasObligatorias.Multiline = True
        Me.labelPlantillasObligatorias.Name = "labelPlantillasObligatorias"
        Me.labelPlantillasObligatorias.ReadOnly = True
        Me.labelPlantillasObligatorias.ResourceKeyForTooltip = Nothing
        Me.labelPlantillasObligatorias.Size = New System.Drawing.Size(304, 20)
        Me.labelPlantillasObligatorias.TabIndex = 12
        Me.labelPlantillasObligatorias.TabStop = False
        Me.labelPlantillasObligatorias.Text = "Plantillas obligatorias"
        '
        'listBoxPlObligatorias
        '
        Me.listBoxPlObligatorias.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listBoxPlObligatorias.CheckedList = False
        Me.listBoxPlObligatorias.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.listBoxPlObligatorias.ItemHeight = 16
        Me.listBoxPlObligatorias.Location = New System.Drawing.Point(320, 56)
        Me.listBoxPlObligatorias.Name = "listBoxPlObligatorias"
        Me.listBoxPlObligatorias.ResourceKeyForTooltip = Nothing
        Me.listBoxPlObligatorias.Size = New System.Drawing.Size(304, 196)
        Me.listBoxPlObligatorias.TabIndex = 13
        '
        'listBoxPlOpcionales
        '
        Me.listBoxPlOpcionales.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listBoxPlOpcionales.CheckedList = False
        Me.listBoxPlOpcionales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.listBoxPlOpcionales.ItemHeight = 16
        Me.listBoxPlOpcionales.Location = New System.Drawing.Point(8, 56)
        Me.listBoxPlOpcionales.Name = "listBoxPlOpcionales"
        Me.listBoxPlOpcionales.ResourceKeyForTooltip = Nothing
        Me.listBoxPlOpcionales.Size = New System.Drawing.Size(288, 196)
        Me.listBoxPlOpcionales.TabIndex = 14
        '
        'WizardPlantillas1
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.Controls.Add(Me.listBoxPlOpcionales)
        Me.Controls.Add(Me.listBoxPlObligatorias)
        Me.Controls.Add(Me.labelPlantillasObligatorias)
        Me.Controls.Add(Me.buttonEliminar)
        Me.Controls.Add(Me.listBoxPlantillasPropias)
        Me.Controls.Add(Me.labelPlantillasUsuario)
        Me.Controls.Add(Me.labelPlantillasOpcionales)
        Me.Controls.Add(Me.labelDescripcionPaso1)
        Me.Controls.Add(Me.buttonBuscar)
        Me.Name = "WizardPlantillas1"
        Me.Size = New System.Drawing.Size(632, 456)
        Me.ResumeLayout(False)

    End Sub

End Class
