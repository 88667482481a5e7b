Partial Class FormDocumentosRelacionados
#Region "Código generado por el Diseñador de Windows Forms "

    Friend WithEvents labelDocumento As Gui.Forms.WinLabel
    Friend WithEvents lvwDocumentosRelacionados As Gui.Forms.WinListView
    Friend WithEvents labelDocumentoRelacionado As Gui.Forms.WinLabel
    Friend WithEvents labelTipoRelacion As Gui.Forms.WinLabel
    Friend WithEvents textDocumento As Gui.Forms.WinTextBox
    Friend WithEvents buttonEliminar As Gui.Forms.WinButton
    Friend WithEvents buttonAniadir As Gui.Forms.WinButton
    Friend WithEvents comboRelaciones As Gui.Forms.WinComboBox
    Friend WithEvents comboDocumentos As Gui.Forms.WinComboBox
    'Requerido por el Diseñador de Windows Forms
    Private Sub InitializeComponent()
        Me.lvwDocumentosRelacionados = New Gui.Forms.WinListView
        Me.labelDocumento = New Gui.Forms.WinLabel
        Me.labelDocumentoRelacionado = New Gui.Forms.WinLabel
        Me.labelTipoRelacion = New Gui.Forms.WinLabel
        Me.textDocumento = New Gui.Forms.WinTextBox
        Me.comboRelaciones = New Gui.Forms.WinComboBox
        Me.buttonEliminar = New Gui.Forms.WinButton
        Me.buttonAniadir = New Gui.Forms.WinButton
        Me.comboDocumentos = New Gui.Forms.WinComboBox
        Me.SuspendLayout()
        '
        'lvwDocumentosRelacionados
        '
        Me.lvwDocumentosRelacionados.AllowColumnReorder = True
        Me.lvwDocumentosRelacionados.FullRowSelect = True
        Me.lvwDocumentosRelacionados.HideSelection = False
        Me.lvwDocumentosRelacionados.Location = New System.Drawing.Point(8, 40)
        Me.lvwDocumentosRelacionados.Name = "lvwDocumentosRelacionados"
        Me.lvwDocumentosRelacionados.ResourceKeyForToolTip = Nothing
        Me.lvwDocumentosRelacionados.ShowHandCursor = False
        Me.lvwDocumentosRelacionados.Size = New System.Drawing.Size(657, 216)
        Me.lvwDocumentosRelacionados.TabIndex = 1
        Me.lvwDocumentosRelacionados.View = System.Windows.Forms.View.Details
        '
        'labelDocumento
        '
        Me.labelDocumento.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelDocumento.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDocumento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDocumento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDocumento.Location = New System.Drawing.Point(8, 10)
        Me.labelDocumento.Multiline = True
        Me.labelDocumento.Name = "labelDocumento"
        Me.labelDocumento.ReadOnly = True
        Me.labelDocumento.ResourceKeyForTooltip = Nothing
        Me.labelDocumento.Size = New System.Drawing.Size(128, 24)
        Me.labelDocumento.TabIndex = 2
        Me.labelDocumento.TabStop = False
        Me.labelDocumento.Text = "Documento"
        '
        'labelDocumentoRelacionado
        '
        Me.labelDocumentoRelacionado.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelDocumentoRelacionado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDocumentoRelacionado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDocumentoRelacionado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDocumentoRelacionado.Location = New System.Drawing.Point(8, 264)
        Me.labelDocumentoRelacionado.Multiline = True
        Me.labelDocumentoRelacionado.Name = "labelDocumentoRelacionado"
        Me.labelDocumentoRelacionado.ReadOnly = True
        Me.labelDocumentoRelacionado.ResourceKeyForTooltip = Nothing
        Me.labelDocumentoRelacionado.Size = New System.Drawing.Size(128, 24)
        Me.labelDocumentoRelacionado.TabIndex = 3
        Me.labelDocumentoRelacionado.TabStop = False
        Me.labelDocumentoRelacionado.Text = "Doc. Relacionado"
        '
        'labelTipoRelacion
        '
        Me.labelTipoRelacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelTipoRelacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipoRelacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTipoRelacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTipoRelacion.Location = New System.Drawing.Point(8, 296)
        Me.labelTipoRelacion.Multiline = True
        Me.labelTipoRelacion.Name = "labelTipoRelacion"
        Me.labelTipoRelacion.ReadOnly = True
        Me.labelTipoRelacion.ResourceKeyForTooltip = Nothing
        Me.labelTipoRelacion.Size = New System.Drawing.Size(128, 24)
        Me.labelTipoRelacion.TabIndex = 4
        Me.labelTipoRelacion.TabStop = False
        Me.labelTipoRelacion.Text = "Tipo Relación"
        '
        'textDocumento
        '
        Me.textDocumento.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textDocumento.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textDocumento.DecimalNumber = 0
        Me.textDocumento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textDocumento.Location = New System.Drawing.Point(145, 10)
        Me.textDocumento.Name = "textDocumento"
        Me.textDocumento.NumberOfDecimalDigits = 2
        Me.textDocumento.ResourceKeyForTooltip = Nothing
        Me.textDocumento.Size = New System.Drawing.Size(376, 24)
        Me.textDocumento.StoreDecimalNumber = False
        Me.textDocumento.TabIndex = 6
        Me.textDocumento.Text = ""
        '
        'comboRelaciones
        '
        Me.comboRelaciones.AutoComplete = False
        Me.comboRelaciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.comboRelaciones.CurrentEditionMode = Gui.EditionModes.None
        Me.comboRelaciones.DisplayMember = Nothing
        Me.comboRelaciones.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboRelaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboRelaciones.Location = New System.Drawing.Point(144, 296)
        Me.comboRelaciones.Name = "comboRelaciones"
        Me.comboRelaciones.ResourceKeyForTooltip = Nothing
        Me.comboRelaciones.Size = New System.Drawing.Size(521, 24)
        Me.comboRelaciones.TabIndex = 8
        Me.comboRelaciones.ValueMember = Nothing
        '
        'buttonEliminar
        '
        Me.buttonEliminar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonEliminar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonEliminar.Location = New System.Drawing.Point(590, 325)
        Me.buttonEliminar.Name = "buttonEliminar"
        Me.buttonEliminar.ResourceKeyForBgImage = Nothing
        Me.buttonEliminar.ResourceKeyForTooltip = Nothing
        Me.buttonEliminar.Size = New System.Drawing.Size(72, 24)
        Me.buttonEliminar.TabIndex = 10
        Me.buttonEliminar.Text = "Eliminar"
        '
        'buttonAniadir
        '
        Me.buttonAniadir.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAniadir.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAniadir.Location = New System.Drawing.Point(510, 325)
        Me.buttonAniadir.Name = "buttonAniadir"
        Me.buttonAniadir.ResourceKeyForBgImage = Nothing
        Me.buttonAniadir.ResourceKeyForTooltip = Nothing
        Me.buttonAniadir.Size = New System.Drawing.Size(72, 24)
        Me.buttonAniadir.TabIndex = 11
        Me.buttonAniadir.Text = "Añadir"
        '
        'comboDocumentos
        '
        Me.comboDocumentos.AutoComplete = False
        Me.comboDocumentos.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.comboDocumentos.CurrentEditionMode = Gui.EditionModes.None
        Me.comboDocumentos.DisplayMember = Nothing
        Me.comboDocumentos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboDocumentos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboDocumentos.Location = New System.Drawing.Point(144, 264)
        Me.comboDocumentos.Name = "comboDocumentos"
        Me.comboDocumentos.ResourceKeyForTooltip = Nothing
        Me.comboDocumentos.Size = New System.Drawing.Size(521, 24)
        Me.comboDocumentos.TabIndex = 12
        Me.comboDocumentos.ValueMember = Nothing
        '
        'FormDocumentosRelacionados
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(787, 461)
        Me.Controls.Add(Me.textDocumento)
        Me.Controls.Add(Me.labelTipoRelacion)
        Me.Controls.Add(Me.labelDocumentoRelacionado)
        Me.Controls.Add(Me.labelDocumento)
        Me.Controls.Add(Me.comboDocumentos)
        Me.Controls.Add(Me.buttonAniadir)
        Me.Controls.Add(Me.buttonEliminar)
        Me.Controls.Add(Me.comboRelaciones)
        Me.Controls.Add(Me.lvwDocumentosRelacionados)
        Me.Name = "FormDocumentosRelacionados"
        Me.Text = "FormDocumentosRelacionados"
        Me.Controls.SetChildIndex(Me.lvwDocumentosRelacionados, 0)
        Me.Controls.SetChildIndex(Me.comboRelaciones, 0)
        Me.Controls.SetChildIndex(Me.buttonEliminar, 0)
        Me.Controls.SetChildIndex(Me.buttonAniadir, 0)
        Me.Controls.SetChildIndex(Me.comboDocumentos, 0)
        Me.Controls.SetChildIndex(Me.labelDocumento, 0)
        Me.Controls.SetChildIndex(Me.labelDocumentoRelacionado, 0)
        Me.Controls.SetChildIndex(Me.labelTipoRelacion, 0)
        Me.Controls.SetChildIndex(Me.textDocumento, 0)
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
