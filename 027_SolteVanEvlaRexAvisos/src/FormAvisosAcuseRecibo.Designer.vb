<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAvisosAcuseRecibo
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnSubirArchivos = New Gui.Forms.WinButton
        Me.WinComboBoxTipoAcuse = New Gui.Forms.WinComboBox
        Me.WinLabelEstado = New Gui.Forms.WinLabel
        Me.WinLabelArchivo = New Gui.Forms.WinLabel
        Me.WinTextBoxRuta = New Gui.Forms.WinTextBox
        Me.WinCheckBoxGenerarAvisoAlColegiado = New Gui.Forms.WinCheckBox
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.btnEliminar = New Gui.Forms.WinButton
        Me.grpArchivo = New Gui.Forms.WinGroupBox
        Me.btnVerArchivo = New Gui.Forms.WinButton
        Me.WinRoundPanel1.SuspendLayout()
        Me.grpArchivo.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnSubirArchivos
        '
        Me.btnSubirArchivos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSubirArchivos.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnSubirArchivos.Location = New System.Drawing.Point(619, 53)
        Me.btnSubirArchivos.Name = "btnSubirArchivos"
        Me.btnSubirArchivos.ResourceKeyForBgImage = Nothing
        Me.btnSubirArchivos.ResourceKeyForTooltip = Nothing
        Me.btnSubirArchivos.Size = New System.Drawing.Size(77, 25)
        Me.btnSubirArchivos.TabIndex = 21
        Me.btnSubirArchivos.Text = "Subir Archivo"
        '
        'WinComboBoxTipoAcuse
        '
        Me.WinComboBoxTipoAcuse.AllowChangeColor = False
        Me.WinComboBoxTipoAcuse.AutoComplete = False
        Me.WinComboBoxTipoAcuse.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinComboBoxTipoAcuse.DisplayMember = Nothing
        Me.WinComboBoxTipoAcuse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxTipoAcuse.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxTipoAcuse.Items.AddRange(New Object() {"Emitido", "Positivo", "Negativo"})
        Me.WinComboBoxTipoAcuse.Location = New System.Drawing.Point(144, 21)
        Me.WinComboBoxTipoAcuse.Name = "WinComboBoxTipoAcuse"
        Me.WinComboBoxTipoAcuse.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxTipoAcuse.Size = New System.Drawing.Size(225, 24)
        Me.WinComboBoxTipoAcuse.TabIndex = 22
        Me.WinComboBoxTipoAcuse.ValueMember = Nothing
        '
        'WinLabelEstado
        '
        Me.WinLabelEstado.AllowChangeColor = False
        Me.WinLabelEstado.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelEstado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelEstado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelEstado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelEstado.Location = New System.Drawing.Point(8, 24)
        Me.WinLabelEstado.Multiline = True
        Me.WinLabelEstado.Name = "WinLabelEstado"
        Me.WinLabelEstado.ReadOnly = True
        Me.WinLabelEstado.ResourceKeyForTooltip = Nothing
        Me.WinLabelEstado.Size = New System.Drawing.Size(135, 20)
        Me.WinLabelEstado.TabIndex = 23
        Me.WinLabelEstado.TabStop = False
        Me.WinLabelEstado.Text = "Estado Acuse Recibo:"
        Me.WinLabelEstado.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'WinLabelArchivo
        '
        Me.WinLabelArchivo.AllowChangeColor = False
        Me.WinLabelArchivo.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelArchivo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelArchivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelArchivo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelArchivo.Location = New System.Drawing.Point(6, 27)
        Me.WinLabelArchivo.Multiline = True
        Me.WinLabelArchivo.Name = "WinLabelArchivo"
        Me.WinLabelArchivo.ReadOnly = True
        Me.WinLabelArchivo.ResourceKeyForTooltip = Nothing
        Me.WinLabelArchivo.Size = New System.Drawing.Size(125, 20)
        Me.WinLabelArchivo.TabIndex = 24
        Me.WinLabelArchivo.TabStop = False
        Me.WinLabelArchivo.Text = "Ruta Archivo acuse:"
        Me.WinLabelArchivo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'WinTextBoxRuta
        '
        Me.WinTextBoxRuta.AllowChangeColor = False
        Me.WinTextBoxRuta.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxRuta.DecimalNumber = 0
        Me.WinTextBoxRuta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxRuta.Location = New System.Drawing.Point(132, 23)
        Me.WinTextBoxRuta.Name = "WinTextBoxRuta"
        Me.WinTextBoxRuta.NumberOfDecimalDigits = 2
        Me.WinTextBoxRuta.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxRuta.Size = New System.Drawing.Size(564, 24)
        Me.WinTextBoxRuta.StoreDecimalNumber = False
        Me.WinTextBoxRuta.TabIndex = 25
        '
        'WinCheckBoxGenerarAvisoAlColegiado
        '
        Me.WinCheckBoxGenerarAvisoAlColegiado.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinCheckBoxGenerarAvisoAlColegiado.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinCheckBoxGenerarAvisoAlColegiado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.WinCheckBoxGenerarAvisoAlColegiado.Location = New System.Drawing.Point(144, 166)
        Me.WinCheckBoxGenerarAvisoAlColegiado.Name = "WinCheckBoxGenerarAvisoAlColegiado"
        Me.WinCheckBoxGenerarAvisoAlColegiado.ResourceKeyForTooltip = Nothing
        Me.WinCheckBoxGenerarAvisoAlColegiado.Size = New System.Drawing.Size(355, 16)
        Me.WinCheckBoxGenerarAvisoAlColegiado.TabIndex = 273
        Me.WinCheckBoxGenerarAvisoAlColegiado.Text = "Generar aviso de recepción de acuse para el colegiado"
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.buttonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.buttonAceptar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(505, 158)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(194, 40)
        Me.WinRoundPanel1.TabIndex = 20
        '
        'buttonCancelar
        '
        Me.buttonCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(100, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(86, 25)
        Me.buttonCancelar.TabIndex = 18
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
        Me.buttonAceptar.Size = New System.Drawing.Size(86, 25)
        Me.buttonAceptar.TabIndex = 17
        Me.buttonAceptar.Text = "Aceptar"
        '
        'btnEliminar
        '
        Me.btnEliminar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnEliminar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnEliminar.Location = New System.Drawing.Point(523, 53)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.ResourceKeyForBgImage = Nothing
        Me.btnEliminar.ResourceKeyForTooltip = Nothing
        Me.btnEliminar.Size = New System.Drawing.Size(90, 25)
        Me.btnEliminar.TabIndex = 274
        Me.btnEliminar.Text = "Eliminar Archivo"
        Me.btnEliminar.Visible = False
        '
        'grpArchivo
        '
        Me.grpArchivo.AllowChangeColor = False
        Me.grpArchivo.Controls.Add(Me.btnVerArchivo)
        Me.grpArchivo.Controls.Add(Me.btnEliminar)
        Me.grpArchivo.Controls.Add(Me.WinTextBoxRuta)
        Me.grpArchivo.Controls.Add(Me.btnSubirArchivos)
        Me.grpArchivo.Controls.Add(Me.WinLabelArchivo)
        Me.grpArchivo.enabled = True
        Me.grpArchivo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpArchivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.grpArchivo.Location = New System.Drawing.Point(12, 51)
        Me.grpArchivo.Name = "grpArchivo"
        Me.grpArchivo.Size = New System.Drawing.Size(714, 99)
        Me.grpArchivo.TabIndex = 275
        Me.grpArchivo.TabStop = False
        Me.grpArchivo.text = "Archivo"
        Me.grpArchivo.text = "Archivo"
        Me.grpArchivo.UseLabelTitle = True
        '
        'btnVerArchivo
        '
        Me.btnVerArchivo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnVerArchivo.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnVerArchivo.Location = New System.Drawing.Point(427, 53)
        Me.btnVerArchivo.Name = "btnVerArchivo"
        Me.btnVerArchivo.ResourceKeyForBgImage = Nothing
        Me.btnVerArchivo.ResourceKeyForTooltip = Nothing
        Me.btnVerArchivo.Size = New System.Drawing.Size(90, 25)
        Me.btnVerArchivo.TabIndex = 275
        Me.btnVerArchivo.Text = "Ver Archivo"
        Me.btnVerArchivo.Visible = False
        '
        'FormAvisosAcuseRecibo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(738, 210)
        Me.Controls.Add(Me.grpArchivo)
        Me.Controls.Add(Me.WinCheckBoxGenerarAvisoAlColegiado)
        Me.Controls.Add(Me.WinComboBoxTipoAcuse)
        Me.Controls.Add(Me.WinLabelEstado)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAvisosAcuseRecibo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Estado Acuse Recibo"
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.WinLabelEstado, 0)
        Me.Controls.SetChildIndex(Me.WinComboBoxTipoAcuse, 0)
        Me.Controls.SetChildIndex(Me.WinCheckBoxGenerarAvisoAlColegiado, 0)
        Me.Controls.SetChildIndex(Me.grpArchivo, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.grpArchivo.ResumeLayout(False)
        Me.grpArchivo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents WinRoundPanel1 As SolteVan.EvlaRex.PanelRedondo
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonAceptar As Gui.Forms.WinButton
    Friend WithEvents btnSubirArchivos As Gui.Forms.WinButton
    Friend WithEvents WinComboBoxTipoAcuse As Gui.Forms.WinComboBox
    Friend WithEvents WinLabelEstado As Gui.Forms.WinLabel
    Friend WithEvents WinLabelArchivo As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxRuta As Gui.Forms.WinTextBox
    Friend WithEvents WinCheckBoxGenerarAvisoAlColegiado As Gui.Forms.WinCheckBox
    Friend WithEvents btnEliminar As Gui.Forms.WinButton
    Friend WithEvents grpArchivo As Gui.Forms.WinGroupBox
    Friend WithEvents btnVerArchivo As Gui.Forms.WinButton
End Class
