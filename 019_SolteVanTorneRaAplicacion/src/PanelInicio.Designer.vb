Partial Public Class PanelInicio
    Inherits Gui.Forms.WinPanel

    Friend WithEvents labelTexto As Gui.Forms.WinLabel
    Friend WithEvents labelNota As Gui.Forms.WinLabel
    Friend WithEvents imgFondo As Gui.Forms.WinPictureBox
    Friend WithEvents WinToolTip1 As Gui.Forms.WinToolTip
    Friend WithEvents labelTextoUsuario As Gui.Forms.WinLabel
    Friend WithEvents ImageListDocumentos As System.Windows.Forms.ImageList
    Friend WithEvents LabelExplicacion As Gui.Forms.WinLabel
    Friend WithEvents Labeliconos As Gui.Forms.WinLabel

    'Reemplazar a Dispose para limpiar la lista de componentes.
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

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.labelTexto = New Gui.Forms.WinLabel
        Me.labelNota = New Gui.Forms.WinLabel
        Me.Labeliconos = New Gui.Forms.WinLabel
        Me.imgFondo = New Gui.Forms.WinPictureBox
        Me.ImageListDocumentos = New System.Windows.Forms.ImageList(Me.components)
        Me.LabelExplicacion = New Gui.Forms.WinLabel
        Me.WinToolTip1 = New Gui.Forms.WinToolTip
        Me.SuspendLayout()
        Me.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        'WinToolTip1
        '
        Me.WinToolTip1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinToolTip1.Location = New System.Drawing.Point(320, 264)
        Me.WinToolTip1.Name = "WinToolTip1"
        Me.WinToolTip1.Size = New System.Drawing.Size(75, 16)
        Me.WinToolTip1.TabIndex = 17
        Me.WinToolTip1.Text = "WinToolTip1"
        Me.WinToolTip1.Visible = False
        '
        'labelTexto
        '
        Me.labelTexto.AllowChangeColor = False
        Me.labelTexto.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(252, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.labelTexto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTexto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTexto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTexto.Location = New System.Drawing.Point(17, 17)
        Me.labelTexto.Multiline = True
        Me.labelTexto.Name = "labelTexto"
        Me.labelTexto.ReadOnly = True
        Me.labelTexto.ResourceKeyForTooltip = Nothing
        Me.labelTexto.Size = New System.Drawing.Size(250, 20)
        Me.labelTexto.TabStop = False
        Me.labelTexto.Text = ""
        Me.labelTexto.Visible = False
        '
        'labelNota
        '
        Me.labelNota.AllowChangeColor = False
        Me.labelNota.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(252, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.labelNota.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNota.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.labelNota.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelNota.Location = New System.Drawing.Point(720, 17)
        Me.labelNota.Name = "labelNota"
        Me.labelNota.ReadOnly = True
        Me.labelNota.ResourceKeyForTooltip = Nothing
        Me.labelNota.Size = New System.Drawing.Size(650, 13)
        Me.labelNota.TabStop = False
        Me.labelNota.Text = ""
        Me.labelNota.Visible = False
        '
        'Labeliconos
        '
        Me.Labeliconos.AllowChangeColor = False
        Me.Labeliconos.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Labeliconos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labeliconos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labeliconos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labeliconos.Location = New System.Drawing.Point(23, 17)
        Me.Labeliconos.Name = "Labeliconos"
        Me.Labeliconos.ReadOnly = True
        Me.Labeliconos.ResourceKeyForTooltip = Nothing
        Me.Labeliconos.Size = New System.Drawing.Size(805, 17)
        Me.Labeliconos.TabStop = False
        Me.Labeliconos.Text = ""
        Me.Labeliconos.Visible = False
        '
        'imgFondo
        '
        Me.imgFondo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.imgFondo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.imgFondo.Location = New System.Drawing.Point(120, 17)
        Me.imgFondo.Name = "imgFondo"
        Me.imgFondo.ResourceKeyForTooltip = Nothing
        Me.imgFondo.Size = New System.Drawing.Size(200, 100)
        Me.imgFondo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.imgFondo.TabStop = False
        Me.imgFondo.Visible = False
        '
        'ImageListDocumentos
        '
        Me.ImageListDocumentos.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListDocumentos.TransparentColor = System.Drawing.Color.Transparent
        '
        'LabelExplicacion
        '
        Me.LabelExplicacion.AllowChangeColor = True
        Me.LabelExplicacion.BackColor = System.Drawing.SystemColors.Info
        Me.LabelExplicacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelExplicacion.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.LabelExplicacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelExplicacion.Location = New System.Drawing.Point(132, 17)
        Me.LabelExplicacion.Multiline = True
        Me.LabelExplicacion.Name = "LabelExplicacion"
        Me.LabelExplicacion.ReadOnly = True
        Me.LabelExplicacion.ResourceKeyForTooltip = Nothing
        Me.LabelExplicacion.Size = New System.Drawing.Size(805, 40)
        Me.LabelExplicacion.TabStop = False
        Me.LabelExplicacion.Text = ""
        Me.LabelExplicacion.Visible = False
        '
        'PanelInicio
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(252, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.Controls.Add(Me.WinToolTip1)
        Me.Controls.Add(Me.labelTexto)
        Me.Controls.Add(Me.imgFondo)
        Me.Controls.Add(Me.LabelExplicacion)
        Me.Controls.Add(Me.Labeliconos)
        Me.Controls.Add(Me.labelNota)
        Me.ResumeLayout(False)

    End Sub
End Class
