<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormEstructuraDocumentalFasesTemporales
    Inherits Gui.Forms.WinForm

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.comboFases = New Gui.Forms.WinComboBox
        Me.labelCarpetasfasestemporales = New Gui.Forms.WinLabel
        Me.TextBoxDescripcion = New Gui.Forms.WinTextBox
        Me.labelDescripcion = New Gui.Forms.WinLabel
        Me.labelOrdinal = New Gui.Forms.WinLabel
        Me.TextBoxOrdinal = New Gui.Forms.WinTextBox
        Me.checkedListCarpetas = New System.Windows.Forms.CheckedListBox
        Me.labelCarpetasAplica = New Gui.Forms.WinLabel
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.WinPictureBoxEncabezado = New Gui.Forms.WinPictureBox
        Me.WinLabel1 = New Gui.Forms.WinLabel
        Me.WinRoundPanel1 = New PanelRedondo
        Me.buttonEliminar = New Gui.Forms.WinButton
        Me.buttonNuevaFase = New Gui.Forms.WinButton
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonGuardar = New Gui.Forms.WinButton
        CType(Me.WinPictureBoxEncabezado, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'comboFases
        '
        Me.comboFases.AllowChangeColor = False
        Me.comboFases.AutoComplete = False
        Me.comboFases.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboFases.DisplayMember = Nothing
        Me.comboFases.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboFases.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboFases.Location = New System.Drawing.Point(167, 78)
        Me.comboFases.MaxLength = 50
        Me.comboFases.Name = "comboFases"
        Me.comboFases.ResourceKeyForTooltip = Nothing
        Me.comboFases.Size = New System.Drawing.Size(197, 24)
        Me.comboFases.TabIndex = 7
        Me.comboFases.ValueMember = Nothing
        '
        'labelCarpetasfasestemporales
        '
        Me.labelCarpetasfasestemporales.AllowChangeColor = False
        Me.labelCarpetasfasestemporales.BackColor = System.Drawing.SystemColors.Window
        Me.labelCarpetasfasestemporales.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCarpetasfasestemporales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelCarpetasfasestemporales.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCarpetasfasestemporales.Location = New System.Drawing.Point(4, 78)
        Me.labelCarpetasfasestemporales.Multiline = True
        Me.labelCarpetasfasestemporales.Name = "labelCarpetasfasestemporales"
        Me.labelCarpetasfasestemporales.ReadOnly = True
        Me.labelCarpetasfasestemporales.ResourceKeyForTooltip = Nothing
        Me.labelCarpetasfasestemporales.Size = New System.Drawing.Size(163, 24)
        Me.labelCarpetasfasestemporales.TabIndex = 6
        Me.labelCarpetasfasestemporales.TabStop = False
        Me.labelCarpetasfasestemporales.Text = "Fases temporales actuales:"
        Me.labelCarpetasfasestemporales.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextBoxDescripcion
        '
        Me.TextBoxDescripcion.AllowChangeColor = False
        Me.TextBoxDescripcion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxDescripcion.DecimalNumber = 0
        Me.TextBoxDescripcion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxDescripcion.Location = New System.Drawing.Point(167, 120)
        Me.TextBoxDescripcion.MaxLength = 50
        Me.TextBoxDescripcion.Name = "TextBoxDescripcion"
        Me.TextBoxDescripcion.NumberOfDecimalDigits = 0
        Me.TextBoxDescripcion.ReadOnly = True
        Me.TextBoxDescripcion.ResourceKeyForTooltip = Nothing
        Me.TextBoxDescripcion.Size = New System.Drawing.Size(197, 24)
        Me.TextBoxDescripcion.StoreDecimalNumber = False
        Me.TextBoxDescripcion.TabIndex = 8
        Me.TextBoxDescripcion.Text = " "
        '
        'labelDescripcion
        '
        Me.labelDescripcion.AllowChangeColor = False
        Me.labelDescripcion.BackColor = System.Drawing.SystemColors.Window
        Me.labelDescripcion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDescripcion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDescripcion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDescripcion.Location = New System.Drawing.Point(82, 120)
        Me.labelDescripcion.Multiline = True
        Me.labelDescripcion.Name = "labelDescripcion"
        Me.labelDescripcion.ReadOnly = True
        Me.labelDescripcion.ResourceKeyForTooltip = Nothing
        Me.labelDescripcion.Size = New System.Drawing.Size(85, 24)
        Me.labelDescripcion.TabIndex = 8
        Me.labelDescripcion.TabStop = False
        Me.labelDescripcion.Text = "Descripcion:"
        Me.labelDescripcion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labelOrdinal
        '
        Me.labelOrdinal.AllowChangeColor = False
        Me.labelOrdinal.BackColor = System.Drawing.SystemColors.Window
        Me.labelOrdinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelOrdinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelOrdinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelOrdinal.Location = New System.Drawing.Point(12, 150)
        Me.labelOrdinal.Multiline = True
        Me.labelOrdinal.Name = "labelOrdinal"
        Me.labelOrdinal.ReadOnly = True
        Me.labelOrdinal.ResourceKeyForTooltip = Nothing
        Me.labelOrdinal.Size = New System.Drawing.Size(155, 24)
        Me.labelOrdinal.TabIndex = 10
        Me.labelOrdinal.TabStop = False
        Me.labelOrdinal.Text = "Identificador Ordinal:"
        Me.labelOrdinal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextBoxOrdinal
        '
        Me.TextBoxOrdinal.AllowChangeColor = False
        Me.TextBoxOrdinal.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxOrdinal.DecimalNumber = 0
        Me.TextBoxOrdinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxOrdinal.Location = New System.Drawing.Point(167, 150)
        Me.TextBoxOrdinal.MaxLength = 50
        Me.TextBoxOrdinal.Name = "TextBoxOrdinal"
        Me.TextBoxOrdinal.NumberOfDecimalDigits = 0
        Me.TextBoxOrdinal.ResourceKeyForTooltip = Nothing
        Me.TextBoxOrdinal.Size = New System.Drawing.Size(195, 24)
        Me.TextBoxOrdinal.StoreDecimalNumber = False
        Me.TextBoxOrdinal.TabIndex = 0
        Me.TextBoxOrdinal.Text = " "
        '
        'checkedListCarpetas
        '
        Me.checkedListCarpetas.CheckOnClick = True
        Me.checkedListCarpetas.Location = New System.Drawing.Point(167, 185)
        Me.checkedListCarpetas.Name = "checkedListCarpetas"
        Me.checkedListCarpetas.Size = New System.Drawing.Size(312, 229)
        Me.checkedListCarpetas.TabIndex = 2
        '
        'labelCarpetasAplica
        '
        Me.labelCarpetasAplica.AllowChangeColor = False
        Me.labelCarpetasAplica.BackColor = System.Drawing.SystemColors.Window
        Me.labelCarpetasAplica.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCarpetasAplica.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelCarpetasAplica.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCarpetasAplica.Location = New System.Drawing.Point(4, 185)
        Me.labelCarpetasAplica.Multiline = True
        Me.labelCarpetasAplica.Name = "labelCarpetasAplica"
        Me.labelCarpetasAplica.ReadOnly = True
        Me.labelCarpetasAplica.ResourceKeyForTooltip = Nothing
        Me.labelCarpetasAplica.Size = New System.Drawing.Size(163, 24)
        Me.labelCarpetasAplica.TabIndex = 29
        Me.labelCarpetasAplica.TabStop = False
        Me.labelCarpetasAplica.Text = "Carpetas en las que aplica:"
        Me.labelCarpetasAplica.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(0, 63)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(550, 2)
        Me.GroupBox2.TabIndex = 35
        Me.GroupBox2.TabStop = False
        '
        'WinPictureBoxEncabezado
        '
        Me.WinPictureBoxEncabezado.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinPictureBoxEncabezado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPictureBoxEncabezado.Location = New System.Drawing.Point(0, 0)
        Me.WinPictureBoxEncabezado.Name = "WinPictureBoxEncabezado"
        Me.WinPictureBoxEncabezado.ResourceKeyForTooltip = Nothing
        Me.WinPictureBoxEncabezado.Size = New System.Drawing.Size(501, 65)
        Me.WinPictureBoxEncabezado.TabIndex = 36
        Me.WinPictureBoxEncabezado.TabStop = False
        '
        'WinLabel1
        '
        Me.WinLabel1.AllowChangeColor = False
        Me.WinLabel1.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabel1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabel1.Location = New System.Drawing.Point(4, 185)
        Me.WinLabel1.Multiline = True
        Me.WinLabel1.Name = "WinLabel1"
        Me.WinLabel1.ReadOnly = True
        Me.WinLabel1.ResourceKeyForTooltip = Nothing
        Me.WinLabel1.Size = New System.Drawing.Size(163, 24)
        Me.WinLabel1.TabIndex = 29
        Me.WinLabel1.TabStop = False
        Me.WinLabel1.Text = "Carpetas en las que aplica:"
        Me.WinLabel1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.buttonEliminar)
        Me.WinRoundPanel1.Controls.Add(Me.buttonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.buttonGuardar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(167, 428)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(312, 40)
        Me.WinRoundPanel1.TabIndex = 6
        '
        'buttonEliminar
        '
        Me.buttonEliminar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonEliminar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonEliminar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonEliminar.Location = New System.Drawing.Point(12, 8)
        Me.buttonEliminar.Name = "buttonEliminar"
        Me.buttonEliminar.ResourceKeyForBgImage = Nothing
        Me.buttonEliminar.ResourceKeyForTooltip = Nothing
        Me.buttonEliminar.Size = New System.Drawing.Size(69, 24)
        Me.buttonEliminar.TabIndex = 3
        Me.buttonEliminar.Text = "Eliminar"
        '
        'buttonNuevaFase
        '
        Me.buttonNuevaFase.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonNuevaFase.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonNuevaFase.Location = New System.Drawing.Point(368, 150)
        Me.buttonNuevaFase.Name = "buttonNuevaFase"
        Me.buttonNuevaFase.ResourceKeyForBgImage = Nothing
        Me.buttonNuevaFase.ResourceKeyForTooltip = Nothing
        Me.buttonNuevaFase.Size = New System.Drawing.Size(72, 24)
        Me.buttonNuevaFase.TabIndex = 1
        Me.buttonNuevaFase.Text = "Nueva Fase"
        '
        'buttonCancelar
        '
        Me.buttonCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(252, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(55, 24)
        Me.buttonCancelar.TabIndex = 5
        Me.buttonCancelar.Text = "Finalizar"
        '
        'buttonGuardar
        '
        Me.buttonGuardar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(187, 8)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(61, 24)
        Me.buttonGuardar.TabIndex = 4
        Me.buttonGuardar.Text = "Aceptar"
        '
        'FormEstructuraDocumentalFasesTemporales
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(493, 480)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.buttonNuevaFase)
        Me.Controls.Add(Me.comboFases)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.labelCarpetasfasestemporales)
        Me.Controls.Add(Me.WinLabel1)
        Me.Controls.Add(Me.labelCarpetasAplica)
        Me.Controls.Add(Me.checkedListCarpetas)
        Me.Controls.Add(Me.WinPictureBoxEncabezado)
        Me.Controls.Add(Me.TextBoxDescripcion)
        Me.Controls.Add(Me.labelOrdinal)
        Me.Controls.Add(Me.TextBoxOrdinal)
        Me.Controls.Add(Me.labelDescripcion)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormEstructuraDocumentalFasesTemporales"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Gestión Fases temporales"
        Me.Controls.SetChildIndex(Me.labelDescripcion, 0)
        Me.Controls.SetChildIndex(Me.TextBoxOrdinal, 0)
        Me.Controls.SetChildIndex(Me.labelOrdinal, 0)
        Me.Controls.SetChildIndex(Me.TextBoxDescripcion, 0)
        Me.Controls.SetChildIndex(Me.WinPictureBoxEncabezado, 0)
        Me.Controls.SetChildIndex(Me.checkedListCarpetas, 0)
        Me.Controls.SetChildIndex(Me.labelCarpetasAplica, 0)
        Me.Controls.SetChildIndex(Me.WinLabel1, 0)
        Me.Controls.SetChildIndex(Me.labelCarpetasfasestemporales, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.comboFases, 0)
        Me.Controls.SetChildIndex(Me.buttonNuevaFase, 0)
        Me.Controls.SetChildIndex(Me.GroupBox2, 0)
        CType(Me.WinPictureBoxEncabezado, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents comboFases As Gui.Forms.WinComboBox
    Friend WithEvents labelCarpetasfasestemporales As Gui.Forms.WinLabel
    Public WithEvents TextBoxDescripcion As Gui.Forms.WinTextBox
    Friend WithEvents labelDescripcion As Gui.Forms.WinLabel
    Friend WithEvents labelOrdinal As Gui.Forms.WinLabel
    Public WithEvents TextBoxOrdinal As Gui.Forms.WinTextBox
    Friend WithEvents checkedListCarpetas As System.Windows.Forms.CheckedListBox
    Friend WithEvents labelCarpetasAplica As Gui.Forms.WinLabel
    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents buttonEliminar As Gui.Forms.WinButton
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonGuardar As Gui.Forms.WinButton
    Friend WithEvents buttonNuevaFase As Gui.Forms.WinButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Public WithEvents WinPictureBoxEncabezado As Gui.Forms.WinPictureBox
    Friend WithEvents WinLabel1 As Gui.Forms.WinLabel
End Class
