Partial Class wizardColegiadoESS2
    Inherits Gui.Forms.WinUserControl

    Friend WithEvents labelDescripcionPaso As Gui.Forms.WinLabel

    Friend WithEvents controlBusqueda As SolteVan.EvlaRex.UCBusquedayResultados

    Private Sub InitializeComponent()
        Me.controlBusqueda = New SolteVan.EvlaRex.UCBusquedayResultados
        Me.labelDescripcionPaso = New Gui.Forms.WinLabel
        Me.SuspendLayout()
        '
        'controlBusqueda
        '
        Me.controlBusqueda.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.controlBusqueda.Location = New System.Drawing.Point(0, 32)
        Me.controlBusqueda.Name = "controlBusqueda"
        Me.controlBusqueda.Size = New System.Drawing.Size(872, 336)
        Me.controlBusqueda.TabIndex = 0
        '
        'labelDescripcionPaso
        '
        Me.labelDescripcionPaso.AllowChangeColor = False
        Me.labelDescripcionPaso.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelDescripcionPaso.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelDescripcionPaso.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDescripcionPaso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDescripcionPaso.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDescripcionPaso.Location = New System.Drawing.Point(8, 8)
        Me.labelDescripcionPaso.Multiline = True
        Me.labelDescripcionPaso.Name = "labelDescripcionPaso"
        Me.labelDescripcionPaso.ReadOnly = True
        Me.labelDescripcionPaso.ResourceKeyForTooltip = Nothing
        Me.labelDescripcionPaso.Size = New System.Drawing.Size(856, 23)
        Me.labelDescripcionPaso.TabIndex = 1
        Me.labelDescripcionPaso.TabStop = False
        Me.labelDescripcionPaso.Text = "Seleccione el colegiado:"
        '
        'wizardColegiadoESS2
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Controls.Add(Me.labelDescripcionPaso)
        Me.Controls.Add(Me.controlBusqueda)
        Me.Name = "wizardColegiadoESS2"
        Me.Size = New System.Drawing.Size(872, 368)
        Me.ResumeLayout(False)

    End Sub

End Class
