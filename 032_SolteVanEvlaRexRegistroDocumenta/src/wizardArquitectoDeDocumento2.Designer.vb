Imports Gui.Forms

Partial Class wizardArquitectoDeDocumento2

#Region " Windows Form Designer generated code "

    'Control de resultado
    Friend WithEvents controlBusqueda As UCBusquedayResultados
    Friend WithEvents labelDescripcionPaso As WinLabel

    'Requerido por el Diseñador de Windows Forms
    Private Sub InitializeComponent()
        Me.controlBusqueda = New UCBusquedayResultados
        Me.labelDescripcionPaso = New WinLabel
        Me.SuspendLayout()
        '
        'controlBusqueda
        '
        Me.controlBusqueda.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.controlBusqueda.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.controlBusqueda.Location = New System.Drawing.Point(0, 32)
        Me.controlBusqueda.Name = "controlBusqueda"
        Me.controlBusqueda.Size = New System.Drawing.Size(600, 336)
        Me.controlBusqueda.TabIndex = 0
        '
        'labelDescripcionPaso
        '
        Me.labelDescripcionPaso.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelDescripcionPaso.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelDescripcionPaso.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDescripcionPaso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDescripcionPaso.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelDescripcionPaso.Location = New System.Drawing.Point(8, 8)
        Me.labelDescripcionPaso.Multiline = True
        Me.labelDescripcionPaso.Name = "labelDescripcionPaso"
        Me.labelDescripcionPaso.ReadOnly = True
        Me.labelDescripcionPaso.ResourceKeyForTooltip = Nothing
        Me.labelDescripcionPaso.Size = New System.Drawing.Size(584, 23)
        Me.labelDescripcionPaso.TabIndex = 1
        Me.labelDescripcionPaso.TabStop = False
        Me.labelDescripcionPaso.Text = "Seleccione el colegiado:"
        '
        'wizardArquitectoDeDocumento2
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.Controls.Add(Me.labelDescripcionPaso)
        Me.Controls.Add(Me.controlBusqueda)
        Me.Name = "wizardArquitectoDeDocumento2"
        Me.Size = New System.Drawing.Size(600, 368)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
