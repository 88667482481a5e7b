Imports Generic.Resources
Imports Gui.Forms


Partial Class FormAvisosRenuncias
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

    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonAceptar As Gui.Forms.WinButton
    Friend WithEvents WinRoundPanel1 As SolteVan.EvlaRex.PanelRedondo
    Friend WithEvents comboboxDocAsume As Gui.Forms.WinComboBox
    Friend WithEvents labelTipoRenuncia As Gui.Forms.WinLabel
    Friend WithEvents checkedListRenuncias As System.Windows.Forms.CheckedListBox
    Friend WithEvents ComboBoxAyuntamiento As Gui.Forms.WinComboBox
    Friend WithEvents labelMunicipio As Gui.Forms.WinLabel
    Friend WithEvents labelDocumentoAsume As Gui.Forms.WinLabel
    Friend WithEvents labelAparejadores As Gui.Forms.WinLabel
    Friend WithEvents comboboxAparejadores As Gui.Forms.WinComboBox
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.WinRoundPanel1 = New PanelRedondo
        Me.comboboxDocAsume = New Gui.Forms.WinComboBox
        Me.labelTipoRenuncia = New Gui.Forms.WinLabel
        Me.checkedListRenuncias = New System.Windows.Forms.CheckedListBox
        Me.ComboBoxAyuntamiento = New Gui.Forms.WinComboBox
        Me.labelMunicipio = New Gui.Forms.WinLabel
        Me.labelDocumentoAsume = New Gui.Forms.WinLabel
        Me.labelAparejadores = New Gui.Forms.WinLabel
        Me.comboboxAparejadores = New Gui.Forms.WinComboBox
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'buttonCancelar
        '
        Me.buttonCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(104, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(90, 25)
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
        Me.buttonAceptar.Size = New System.Drawing.Size(90, 25)
        Me.buttonAceptar.TabIndex = 17
        Me.buttonAceptar.Text = "Aceptar"
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.buttonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.buttonAceptar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(312, 344)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(200, 40)
        Me.WinRoundPanel1.TabIndex = 19
        '
        'comboboxDocAsume
        '
        Me.comboboxDocAsume.AutoComplete = False
        Me.comboboxDocAsume.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.comboboxDocAsume.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboboxDocAsume.DisplayMember = Nothing
        Me.comboboxDocAsume.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboboxDocAsume.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.comboboxDocAsume.Location = New System.Drawing.Point(16, 312)
        Me.comboboxDocAsume.Name = "comboboxDocAsume"
        Me.comboboxDocAsume.ResourceKeyForTooltip = Nothing
        Me.comboboxDocAsume.Size = New System.Drawing.Size(528, 21)
        Me.comboboxDocAsume.TabIndex = 26
        Me.comboboxDocAsume.ValueMember = Nothing
        '
        'labelTipoRenuncia
        '
        Me.labelTipoRenuncia.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelTipoRenuncia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipoRenuncia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTipoRenuncia.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTipoRenuncia.Location = New System.Drawing.Point(24, 16)
        Me.labelTipoRenuncia.Multiline = True
        Me.labelTipoRenuncia.Name = "labelTipoRenuncia"
        Me.labelTipoRenuncia.ReadOnly = True
        Me.labelTipoRenuncia.ResourceKeyForTooltip = Nothing
        Me.labelTipoRenuncia.Size = New System.Drawing.Size(344, 20)
        Me.labelTipoRenuncia.TabIndex = 28
        Me.labelTipoRenuncia.TabStop = False
        Me.labelTipoRenuncia.Text = "Tipo de aviso de renuncia"
        '
        'checkedListRenuncias
        '
        Me.checkedListRenuncias.CheckOnClick = True
        Me.checkedListRenuncias.Location = New System.Drawing.Point(16, 40)
        Me.checkedListRenuncias.Name = "checkedListRenuncias"
        Me.checkedListRenuncias.Size = New System.Drawing.Size(528, 139)
        Me.checkedListRenuncias.TabIndex = 30
        '
        'ComboBoxAyuntamiento
        '
        Me.ComboBoxAyuntamiento.AutoComplete = False
        Me.ComboBoxAyuntamiento.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ComboBoxAyuntamiento.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboBoxAyuntamiento.DisplayMember = Nothing
        Me.ComboBoxAyuntamiento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxAyuntamiento.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.ComboBoxAyuntamiento.Location = New System.Drawing.Point(16, 208)
        Me.ComboBoxAyuntamiento.Name = "ComboBoxAyuntamiento"
        Me.ComboBoxAyuntamiento.ResourceKeyForTooltip = Nothing
        Me.ComboBoxAyuntamiento.Size = New System.Drawing.Size(528, 21)
        Me.ComboBoxAyuntamiento.TabIndex = 31
        Me.ComboBoxAyuntamiento.ValueMember = Nothing
        '
        'labelMunicipio
        '
        Me.labelMunicipio.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelMunicipio.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMunicipio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelMunicipio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelMunicipio.Location = New System.Drawing.Point(16, 192)
        Me.labelMunicipio.Multiline = True
        Me.labelMunicipio.Name = "labelMunicipio"
        Me.labelMunicipio.ReadOnly = True
        Me.labelMunicipio.ResourceKeyForTooltip = Nothing
        Me.labelMunicipio.Size = New System.Drawing.Size(344, 16)
        Me.labelMunicipio.TabIndex = 32
        Me.labelMunicipio.TabStop = False
        Me.labelMunicipio.Text = "Municipio"
        '
        'labelDocumentoAsume
        '
        Me.labelDocumentoAsume.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelDocumentoAsume.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDocumentoAsume.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDocumentoAsume.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDocumentoAsume.Location = New System.Drawing.Point(16, 296)
        Me.labelDocumentoAsume.Multiline = True
        Me.labelDocumentoAsume.Name = "labelDocumentoAsume"
        Me.labelDocumentoAsume.ReadOnly = True
        Me.labelDocumentoAsume.ResourceKeyForTooltip = Nothing
        Me.labelDocumentoAsume.Size = New System.Drawing.Size(344, 16)
        Me.labelDocumentoAsume.TabIndex = 33
        Me.labelDocumentoAsume.TabStop = False
        Me.labelDocumentoAsume.Text = "Asumen los colegiados del documento:"
        '
        'labelAparejadores
        '
        Me.labelAparejadores.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelAparejadores.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAparejadores.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelAparejadores.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelAparejadores.Location = New System.Drawing.Point(16, 248)
        Me.labelAparejadores.Multiline = True
        Me.labelAparejadores.Name = "labelAparejadores"
        Me.labelAparejadores.ReadOnly = True
        Me.labelAparejadores.ResourceKeyForTooltip = Nothing
        Me.labelAparejadores.Size = New System.Drawing.Size(344, 16)
        Me.labelAparejadores.TabIndex = 35
        Me.labelAparejadores.TabStop = False
        Me.labelAparejadores.Text = "Colegio de aparejadores"
        '
        'comboboxAparejadores
        '
        Me.comboboxAparejadores.AutoComplete = False
        Me.comboboxAparejadores.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.comboboxAparejadores.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboboxAparejadores.DisplayMember = Nothing
        Me.comboboxAparejadores.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboboxAparejadores.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.comboboxAparejadores.Location = New System.Drawing.Point(16, 264)
        Me.comboboxAparejadores.Name = "comboboxAparejadores"
        Me.comboboxAparejadores.ResourceKeyForTooltip = Nothing
        Me.comboboxAparejadores.Size = New System.Drawing.Size(528, 21)
        Me.comboboxAparejadores.TabIndex = 34
        Me.comboboxAparejadores.ValueMember = Nothing
        '
        'FormAvisosRenuncias
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(562, 400)
        Me.Controls.Add(Me.labelAparejadores)
        Me.Controls.Add(Me.comboboxAparejadores)
        Me.Controls.Add(Me.labelDocumentoAsume)
        Me.Controls.Add(Me.labelMunicipio)
        Me.Controls.Add(Me.ComboBoxAyuntamiento)
        Me.Controls.Add(Me.checkedListRenuncias)
        Me.Controls.Add(Me.labelTipoRenuncia)
        Me.Controls.Add(Me.comboboxDocAsume)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAvisosRenuncias"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.comboboxDocAsume, 0)
        Me.Controls.SetChildIndex(Me.labelTipoRenuncia, 0)
        Me.Controls.SetChildIndex(Me.checkedListRenuncias, 0)
        Me.Controls.SetChildIndex(Me.ComboBoxAyuntamiento, 0)
        Me.Controls.SetChildIndex(Me.labelMunicipio, 0)
        Me.Controls.SetChildIndex(Me.labelDocumentoAsume, 0)
        Me.Controls.SetChildIndex(Me.comboboxAparejadores, 0)
        Me.Controls.SetChildIndex(Me.labelAparejadores, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
