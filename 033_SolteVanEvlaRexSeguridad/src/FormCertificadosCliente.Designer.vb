Partial Class FormCertificadosCliente

    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Private components As System.ComponentModel.IContainer
    Friend WithEvents WinButtonRecargar As Gui.Forms.WinButton
    Friend WithEvents labelAgentes As Gui.Forms.WinLabel
    Friend WithEvents labelPoliticaFirma As Gui.Forms.WinLabel
    Friend WithEvents grpSelFuncion As Gui.Forms.WinGroupBox
    Friend WithEvents picIconoFirma As Gui.Forms.WinPictureBox
    Friend WithEvents grpSelCertificados As Gui.Forms.WinGroupBox
    Friend WithEvents LabelCertificados As Gui.Forms.WinLabel
    Friend WithEvents listViewCertificados As Gui.Forms.WinListView
    Friend WithEvents Nombre As System.Windows.Forms.ColumnHeader
    Friend WithEvents CA As System.Windows.Forms.ColumnHeader
    Friend WithEvents DNI As System.Windows.Forms.ColumnHeader
    Friend WithEvents SerialNumber As System.Windows.Forms.ColumnHeader
    Friend WithEvents FechaFin As System.Windows.Forms.ColumnHeader
    Friend WithEvents Indice As System.Windows.Forms.ColumnHeader
    Friend WithEvents picHelp As Gui.Forms.WinPictureBox
    Friend WithEvents winRoundPanel1 As PanelRedondo
    Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Friend WithEvents picIconoAyudaCertNoTORTAFEN As Gui.Forms.WinPictureBox

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormCertificadosCliente))
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.WinButtonRecargar = New Gui.Forms.WinButton
        Me.labelAgentes = New Gui.Forms.WinLabel
        Me.labelPoliticaFirma = New Gui.Forms.WinLabel
        Me.grpSelFuncion = New Gui.Forms.WinGroupBox
        Me.picIconoFirma = New Gui.Forms.WinPictureBox
        Me.grpSelCertificados = New Gui.Forms.WinGroupBox
        Me.picIconoAyudaCertNoTORTAFEN = New Gui.Forms.WinPictureBox
        Me.LabelCertificados = New Gui.Forms.WinLabel
        Me.listViewCertificados = New Gui.Forms.WinListView
        Me.Nombre = New System.Windows.Forms.ColumnHeader
        Me.CA = New System.Windows.Forms.ColumnHeader
        Me.DNI = New System.Windows.Forms.ColumnHeader
        Me.SerialNumber = New System.Windows.Forms.ColumnHeader
        Me.FechaFin = New System.Windows.Forms.ColumnHeader
        Me.Indice = New System.Windows.Forms.ColumnHeader
        Me.picHelp = New Gui.Forms.WinPictureBox
        Me.winRoundPanel1 = New PanelRedondo
        Me.WinButtonCancelar = New Gui.Forms.WinButton
        Me.WinButtonAceptar = New Gui.Forms.WinButton
        Me.grpSelFuncion.SuspendLayout()
        CType(Me.picIconoFirma, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpSelCertificados.SuspendLayout()
        CType(Me.picIconoAyudaCertNoTORTAFEN, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.winRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageList
        '
        Me.ImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'WinButtonRecargar
        '
        Me.WinButtonRecargar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.WinButtonRecargar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonRecargar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonRecargar.Location = New System.Drawing.Point(12, 284)
        Me.WinButtonRecargar.Name = "WinButtonRecargar"
        Me.WinButtonRecargar.ResourceKeyForBgImage = Nothing
        Me.WinButtonRecargar.ResourceKeyForTooltip = Nothing
        Me.WinButtonRecargar.Size = New System.Drawing.Size(136, 24)
        Me.WinButtonRecargar.TabIndex = 16
        Me.WinButtonRecargar.Text = "Recargar Certificados"
        '
        'labelAgentes
        '
        Me.labelAgentes.AllowChangeColor = False
        Me.labelAgentes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labelAgentes.BackColor = System.Drawing.SystemColors.Window
        Me.labelAgentes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAgentes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelAgentes.Location = New System.Drawing.Point(23, 44)
        Me.labelAgentes.Multiline = True
        Me.labelAgentes.Name = "labelAgentes"
        Me.labelAgentes.ReadOnly = True
        Me.labelAgentes.ResourceKeyForTooltip = Nothing
        Me.labelAgentes.Size = New System.Drawing.Size(700, 16)
        Me.labelAgentes.TabIndex = 19
        Me.labelAgentes.TabStop = False
        Me.labelAgentes.Text = "Agentes: "
        '
        'labelPoliticaFirma
        '
        Me.labelPoliticaFirma.AllowChangeColor = False
        Me.labelPoliticaFirma.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labelPoliticaFirma.BackColor = System.Drawing.SystemColors.Window
        Me.labelPoliticaFirma.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPoliticaFirma.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPoliticaFirma.Location = New System.Drawing.Point(6, 20)
        Me.labelPoliticaFirma.Multiline = True
        Me.labelPoliticaFirma.Name = "labelPoliticaFirma"
        Me.labelPoliticaFirma.ReadOnly = True
        Me.labelPoliticaFirma.ResourceKeyForTooltip = Nothing
        Me.labelPoliticaFirma.Size = New System.Drawing.Size(716, 16)
        Me.labelPoliticaFirma.TabIndex = 20
        Me.labelPoliticaFirma.TabStop = False
        Me.labelPoliticaFirma.Text = "Nota: No se muestran los certificados digitales emitidos por la Entidad Ejemplo"
        '
        'grpSelFuncion
        '
        Me.grpSelFuncion.AllowChangeColor = False
        Me.grpSelFuncion.Controls.Add(Me.picIconoFirma)
        Me.grpSelFuncion.Controls.Add(Me.labelAgentes)
        Me.grpSelFuncion.enabled = True
        Me.grpSelFuncion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpSelFuncion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.grpSelFuncion.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.grpSelFuncion.Location = New System.Drawing.Point(12, 6)
        Me.grpSelFuncion.Name = "grpSelFuncion"
        Me.grpSelFuncion.Size = New System.Drawing.Size(750, 66)
        Me.grpSelFuncion.TabIndex = 21
        Me.grpSelFuncion.TabStop = False
        Me.grpSelFuncion.text = "Selección de función"
        Me.grpSelFuncion.text = "Selección de función"
        Me.grpSelFuncion.UseLabelTitle = True
        '
        'picIconoFirma
        '
        Me.picIconoFirma.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picIconoFirma.Location = New System.Drawing.Point(6, 44)
        Me.picIconoFirma.Name = "picIconoFirma"
        Me.picIconoFirma.ResourceKeyForTooltip = Nothing
        Me.picIconoFirma.Size = New System.Drawing.Size(16, 16)
        Me.picIconoFirma.TabIndex = 20
        Me.picIconoFirma.TabStop = False
        '
        'grpSelCertificados
        '
        Me.grpSelCertificados.AllowChangeColor = False
        Me.grpSelCertificados.Controls.Add(Me.picIconoAyudaCertNoTORTAFEN)
        Me.grpSelCertificados.Controls.Add(Me.LabelCertificados)
        Me.grpSelCertificados.Controls.Add(Me.listViewCertificados)
        Me.grpSelCertificados.Controls.Add(Me.labelPoliticaFirma)
        Me.grpSelCertificados.enabled = True
        Me.grpSelCertificados.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpSelCertificados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.grpSelCertificados.Location = New System.Drawing.Point(12, 77)
        Me.grpSelCertificados.Name = "grpSelCertificados"
        Me.grpSelCertificados.Size = New System.Drawing.Size(758, 192)
        Me.grpSelCertificados.TabIndex = 22
        Me.grpSelCertificados.TabStop = False
        Me.grpSelCertificados.text = "Certificados presentes no sistema"
        Me.grpSelCertificados.text = "Certificados presentes no sistema"
        Me.grpSelCertificados.UseLabelTitle = True
        '
        'picIconoAyudaCertNoTORTAFEN
        '
        Me.picIconoAyudaCertNoTORTAFEN.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picIconoAyudaCertNoTORTAFEN.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picIconoAyudaCertNoTORTAFEN.Location = New System.Drawing.Point(725, 17)
        Me.picIconoAyudaCertNoTORTAFEN.Name = "picIconoAyudaCertNoTORTAFEN"
        Me.picIconoAyudaCertNoTORTAFEN.ResourceKeyForTooltip = Nothing
        Me.picIconoAyudaCertNoTORTAFEN.Size = New System.Drawing.Size(24, 24)
        Me.picIconoAyudaCertNoTORTAFEN.TabIndex = 258
        Me.picIconoAyudaCertNoTORTAFEN.TabStop = False
        Me.picIconoAyudaCertNoTORTAFEN.Visible = False
        '
        'LabelCertificados
        '
        Me.LabelCertificados.AllowChangeColor = False
        Me.LabelCertificados.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelCertificados.BackColor = System.Drawing.SystemColors.Window
        Me.LabelCertificados.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelCertificados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelCertificados.Location = New System.Drawing.Point(6, 40)
        Me.LabelCertificados.Multiline = True
        Me.LabelCertificados.Name = "LabelCertificados"
        Me.LabelCertificados.ReadOnly = True
        Me.LabelCertificados.ResourceKeyForTooltip = Nothing
        Me.LabelCertificados.Size = New System.Drawing.Size(454, 16)
        Me.LabelCertificados.TabIndex = 22
        Me.LabelCertificados.TabStop = False
        Me.LabelCertificados.Text = "Seleccione uno de los certificados disponibles"
        Me.LabelCertificados.Visible = False
        '
        'listViewCertificados
        '
        Me.listViewCertificados.AllowColumnReorder = True
        Me.listViewCertificados.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.listViewCertificados.BackColor = System.Drawing.Color.White
        Me.listViewCertificados.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Nombre, Me.CA, Me.DNI, Me.SerialNumber, Me.FechaFin, Me.Indice})
        Me.listViewCertificados.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listViewCertificados.FullRowSelect = True
        Me.listViewCertificados.Location = New System.Drawing.Point(8, 60)
        Me.listViewCertificados.MultiSelect = False
        Me.listViewCertificados.Name = "listViewCertificados"
        Me.listViewCertificados.ResourceKeyForToolTip = Nothing
        Me.listViewCertificados.ShowHandCursor = False
        Me.listViewCertificados.Size = New System.Drawing.Size(742, 114)
        Me.listViewCertificados.TabIndex = 21
        Me.listViewCertificados.UseCompatibleStateImageBehavior = False
        Me.listViewCertificados.View = System.Windows.Forms.View.Details
        '
        'Nombre
        '
        Me.Nombre.Text = "Nombre"
        Me.Nombre.Width = 220
        '
        'CA
        '
        Me.CA.Text = "CA"
        Me.CA.Width = 190
        '
        'DNI
        '
        Me.DNI.Text = "DNI"
        Me.DNI.Width = 80
        '
        'SerialNumber
        '
        Me.SerialNumber.Text = "Número de serie"
        Me.SerialNumber.Width = 140
        '
        'FechaFin
        '
        Me.FechaFin.Text = "FechaFin"
        Me.FechaFin.Width = 100
        '
        'Indice
        '
        Me.Indice.Text = "Indice"
        Me.Indice.Width = 0
        '
        'picHelp
        '
        Me.picHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picHelp.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picHelp.Location = New System.Drawing.Point(746, 13)
        Me.picHelp.Name = "picHelp"
        Me.picHelp.ResourceKeyForTooltip = Nothing
        Me.picHelp.Size = New System.Drawing.Size(24, 24)
        Me.picHelp.TabIndex = 23
        Me.picHelp.TabStop = False
        '
        'winRoundPanel1
        '
        Me.winRoundPanel1.AllowChangeColor = False
        Me.winRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.winRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.winRoundPanel1.Controls.Add(Me.WinButtonCancelar)
        Me.winRoundPanel1.Controls.Add(Me.WinButtonAceptar)
        Me.winRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.winRoundPanel1.Location = New System.Drawing.Point(573, 277)
        Me.winRoundPanel1.Name = "winRoundPanel1"
        Me.winRoundPanel1.Size = New System.Drawing.Size(168, 38)
        Me.winRoundPanel1.TabIndex = 2
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.CausesValidation = False
        Me.WinButtonCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(88, 7)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(73, 24)
        Me.WinButtonCancelar.TabIndex = 1
        Me.WinButtonCancelar.Text = "Cancelar"
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.CausesValidation = False
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(7, 7)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(73, 24)
        Me.WinButtonAceptar.TabIndex = 0
        Me.WinButtonAceptar.Text = "Aceptar"
        '
        'FormCertificadosCliente
        '
        Me.AcceptButton = Me.WinButtonAceptar
        Me.CancelButton = Me.WinButtonCancelar
        Me.ClientSize = New System.Drawing.Size(783, 327)
        Me.Controls.Add(Me.picHelp)
        Me.Controls.Add(Me.grpSelCertificados)
        Me.Controls.Add(Me.grpSelFuncion)
        Me.Controls.Add(Me.winRoundPanel1)
        Me.Controls.Add(Me.WinButtonRecargar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        ' The form's .resx is not among the sources: without it the form keeps the default icon.
        Try
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCertificadosCliente"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.SetChildIndex(Me.WinButtonRecargar, 0)
        Me.Controls.SetChildIndex(Me.winRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.grpSelFuncion, 0)
        Me.Controls.SetChildIndex(Me.grpSelCertificados, 0)
        Me.Controls.SetChildIndex(Me.picHelp, 0)
        Me.grpSelFuncion.ResumeLayout(False)
        Me.grpSelFuncion.PerformLayout()
        CType(Me.picIconoFirma, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpSelCertificados.ResumeLayout(False)
        Me.grpSelCertificados.PerformLayout()
        CType(Me.picIconoAyudaCertNoTORTAFEN, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.winRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
