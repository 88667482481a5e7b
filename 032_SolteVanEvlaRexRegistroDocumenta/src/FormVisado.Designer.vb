Partial Class FormVisado

    Friend WithEvents labelFechaVisado As Gui.Forms.WinLabel
    Friend WithEvents labelTipoSello As Gui.Forms.WinLabel
    Friend WithEvents dateTimePickerVisado As Gui.Forms.WinDateTimePicker
    Friend WithEvents comboTipoSello As Gui.Forms.WinComboBox
    Friend WithEvents labelTipoVisadoMotivo As Gui.Forms.WinLabel
    Friend WithEvents WinRoundPanel1 As SolteVan.EvlaRex.PanelRedondo
    Friend WithEvents buttonAceptar As Gui.Forms.WinButton
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents treeTiposVisadoMotivo As Gui.Forms.WinTreeView
    Friend WithEvents labelInfoVisado As Gui.Forms.WinLabel

#Region " Código generado por el Diseñador de Windows Forms "

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Private Sub InitializeComponent()
        Dim xmlHierarchyDocument As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim schemaSet As System.Xml.Schema.XmlSchemaSet = New System.Xml.Schema.XmlSchemaSet
        Dim schemaCompilationSettings As System.Xml.Schema.XmlSchemaCompilationSettings = New System.Xml.Schema.XmlSchemaCompilationSettings
        Me.labelFechaVisado = New Gui.Forms.WinLabel
        Me.dateTimePickerVisado = New Gui.Forms.WinDateTimePicker
        Me.labelTipoSello = New Gui.Forms.WinLabel
        Me.comboTipoSello = New Gui.Forms.WinComboBox
        Me.labelTipoVisadoMotivo = New Gui.Forms.WinLabel
        Me.treeTiposVisadoMotivo = New Gui.Forms.WinTreeView
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.labelInfoVisado = New Gui.Forms.WinLabel
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'labelFechaVisado
        '
        Me.labelFechaVisado.AllowChangeColor = False
        Me.labelFechaVisado.BackColor = System.Drawing.SystemColors.Window
        Me.labelFechaVisado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaVisado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaVisado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaVisado.Location = New System.Drawing.Point(8, 56)
        Me.labelFechaVisado.Multiline = True
        Me.labelFechaVisado.Name = "labelFechaVisado"
        Me.labelFechaVisado.ReadOnly = True
        Me.labelFechaVisado.ResourceKeyForTooltip = Nothing
        Me.labelFechaVisado.Size = New System.Drawing.Size(88, 20)
        Me.labelFechaVisado.TabIndex = 1
        Me.labelFechaVisado.TabStop = False
        Me.labelFechaVisado.Text = "Fecha Visado:"
        '
        'dateTimePickerVisado
        '
        Me.dateTimePickerVisado.AllowChangeColor = False
        Me.dateTimePickerVisado.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.dateTimePickerVisado.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dateTimePickerVisado.CustomFormat = "dd/MM/yyyy"
        Me.dateTimePickerVisado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dateTimePickerVisado.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dateTimePickerVisado.Location = New System.Drawing.Point(96, 56)
        Me.dateTimePickerVisado.Name = "dateTimePickerVisado"
        Me.dateTimePickerVisado.Size = New System.Drawing.Size(104, 24)
        Me.dateTimePickerVisado.TabIndex = 2
        '
        'labelTipoSello
        '
        Me.labelTipoSello.AllowChangeColor = False
        Me.labelTipoSello.BackColor = System.Drawing.SystemColors.Window
        Me.labelTipoSello.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipoSello.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTipoSello.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTipoSello.Location = New System.Drawing.Point(256, 56)
        Me.labelTipoSello.Multiline = True
        Me.labelTipoSello.Name = "labelTipoSello"
        Me.labelTipoSello.ReadOnly = True
        Me.labelTipoSello.ResourceKeyForTooltip = Nothing
        Me.labelTipoSello.Size = New System.Drawing.Size(104, 20)
        Me.labelTipoSello.TabIndex = 3
        Me.labelTipoSello.TabStop = False
        Me.labelTipoSello.Text = "Tipo de Sello:"
        '
        'comboTipoSello
        '
        Me.comboTipoSello.AllowChangeColor = False
        Me.comboTipoSello.AutoComplete = False
        Me.comboTipoSello.CurrentEditionMode = Gui.EditionModes.None
        Me.comboTipoSello.DisplayMember = Nothing
        Me.comboTipoSello.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTipoSello.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTipoSello.Location = New System.Drawing.Point(360, 56)
        Me.comboTipoSello.Name = "comboTipoSello"
        Me.comboTipoSello.ResourceKeyForTooltip = Nothing
        Me.comboTipoSello.Size = New System.Drawing.Size(344, 24)
        Me.comboTipoSello.TabIndex = 4
        Me.comboTipoSello.ValueMember = Nothing
        '
        'labelTipoVisadoMotivo
        '
        Me.labelTipoVisadoMotivo.AllowChangeColor = False
        Me.labelTipoVisadoMotivo.BackColor = System.Drawing.SystemColors.Window
        Me.labelTipoVisadoMotivo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipoVisadoMotivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTipoVisadoMotivo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTipoVisadoMotivo.Location = New System.Drawing.Point(8, 88)
        Me.labelTipoVisadoMotivo.Multiline = True
        Me.labelTipoVisadoMotivo.Name = "labelTipoVisadoMotivo"
        Me.labelTipoVisadoMotivo.ReadOnly = True
        Me.labelTipoVisadoMotivo.ResourceKeyForTooltip = Nothing
        Me.labelTipoVisadoMotivo.Size = New System.Drawing.Size(168, 20)
        Me.labelTipoVisadoMotivo.TabIndex = 5
        Me.labelTipoVisadoMotivo.TabStop = False
        Me.labelTipoVisadoMotivo.Text = "Tipo Visado / Motivo:"
        '
        'treeTiposVisadoMotivo
        '
        Me.treeTiposVisadoMotivo.AllowChangeColor = False
        Me.treeTiposVisadoMotivo.DescriptionColumn = ""
        Me.treeTiposVisadoMotivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.treeTiposVisadoMotivo.HierarchyDataSet = Nothing
        Me.treeTiposVisadoMotivo.IdColumn = ""
        Me.treeTiposVisadoMotivo.Location = New System.Drawing.Point(8, 112)
        Me.treeTiposVisadoMotivo.Name = "treeTiposVisadoMotivo"
        Me.treeTiposVisadoMotivo.NodeImages = Nothing
        Me.treeTiposVisadoMotivo.ParentIdColumn = ""
        Me.treeTiposVisadoMotivo.ResourceKeyForTooltip = Nothing
        Me.treeTiposVisadoMotivo.RootMode = Gui.Forms.WinTreeView.RootDescription.NullValueInTable
        Me.treeTiposVisadoMotivo.RootNode = Nothing
        Me.treeTiposVisadoMotivo.RootValue = Nothing
        Me.treeTiposVisadoMotivo.Separator = "\"
        Me.treeTiposVisadoMotivo.SeparatorAtBeginning = False
        Me.treeTiposVisadoMotivo.ShowXMLRootNode = True
        Me.treeTiposVisadoMotivo.Size = New System.Drawing.Size(696, 352)
        Me.treeTiposVisadoMotivo.TabIndex = 6
        Me.treeTiposVisadoMotivo.TableIndex = 0
        Me.treeTiposVisadoMotivo.TableName = Nothing
        Me.treeTiposVisadoMotivo.XMLHierarchyDocument = xmlHierarchyDocument
        Me.treeTiposVisadoMotivo.XMLHierarchyFile = ""
        Me.treeTiposVisadoMotivo.XMLHierarchyText = ""
        Me.treeTiposVisadoMotivo.XMLValueAttribute = ""
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.buttonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.buttonAceptar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(477, 470)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(219, 40)
        Me.WinRoundPanel1.TabIndex = 7
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(120, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(90, 22)
        Me.buttonCancelar.TabIndex = 1
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonAceptar
        '
        Me.buttonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAceptar.Location = New System.Drawing.Point(8, 8)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.ResourceKeyForBgImage = Nothing
        Me.buttonAceptar.ResourceKeyForTooltip = Nothing
        Me.buttonAceptar.Size = New System.Drawing.Size(106, 22)
        Me.buttonAceptar.TabIndex = 0
        Me.buttonAceptar.Text = "Visar - Registrar"
        '
        'labelInfoVisado
        '
        Me.labelInfoVisado.AllowChangeColor = False
        Me.labelInfoVisado.BackColor = System.Drawing.SystemColors.Window
        Me.labelInfoVisado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelInfoVisado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelInfoVisado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelInfoVisado.Location = New System.Drawing.Point(8, 16)
        Me.labelInfoVisado.Multiline = True
        Me.labelInfoVisado.Name = "labelInfoVisado"
        Me.labelInfoVisado.ReadOnly = True
        Me.labelInfoVisado.ResourceKeyForTooltip = Nothing
        Me.labelInfoVisado.Size = New System.Drawing.Size(688, 20)
        Me.labelInfoVisado.TabIndex = 8
        Me.labelInfoVisado.TabStop = False
        Me.labelInfoVisado.Text = "Documento visado por ..."
        '
        'FormVisado
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(744, 518)
        Me.Controls.Add(Me.labelInfoVisado)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.treeTiposVisadoMotivo)
        Me.Controls.Add(Me.labelTipoVisadoMotivo)
        Me.Controls.Add(Me.comboTipoSello)
        Me.Controls.Add(Me.labelTipoSello)
        Me.Controls.Add(Me.dateTimePickerVisado)
        Me.Controls.Add(Me.labelFechaVisado)
        Me.Name = "FormVisado"
        Me.Text = "Visado"
        Me.Controls.SetChildIndex(Me.labelFechaVisado, 0)
        Me.Controls.SetChildIndex(Me.dateTimePickerVisado, 0)
        Me.Controls.SetChildIndex(Me.labelTipoSello, 0)
        Me.Controls.SetChildIndex(Me.comboTipoSello, 0)
        Me.Controls.SetChildIndex(Me.labelTipoVisadoMotivo, 0)
        Me.Controls.SetChildIndex(Me.treeTiposVisadoMotivo, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.labelInfoVisado, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
