Imports Generic.UtilityForms
Partial Public Class FormEditorTextosPredefinidos
    Inherits FormHtmlEditor

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    Friend WithEvents WinLabelNombre As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxNombre As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelTipoTexto As Gui.Forms.WinLabel
    Friend WithEvents WinComboBoxTipos As Gui.Forms.WinComboBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.WinLabelNombre = New Gui.Forms.WinLabel()
        Me.WinTextBoxNombre = New Gui.Forms.WinTextBox()
        Me.WinLabelTipoTexto = New Gui.Forms.WinLabel()
        Me.WinComboBoxTipos = New Gui.Forms.WinComboBox()
        Me.SuspendLayout()
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.Location = New System.Drawing.Point(550, 520)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        '
        'radioSaveAsHTML
        '
        Me.radioSaveAsHTML.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.radioSaveAsHTML.Location = New System.Drawing.Point(15, 45)
        Me.radioSaveAsHTML.Name = "radioSaveAsHTML"
        '
        'radioSaveAsPlainText
        '
        Me.radioSaveAsPlainText.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.radioSaveAsPlainText.Location = New System.Drawing.Point(230, 45)
        Me.radioSaveAsPlainText.Name = "radioSaveAsPlainText"
        '
        'UcHtmlEditor
        '
        Me.UcHtmlEditor.Name = "UcHtmlEditor"
        Me.UcHtmlEditor.Size = New System.Drawing.Size(722, 29)
        '
        'WinLabelNombre
        '
        Me.WinLabelNombre.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelNombre.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNombre.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelNombre.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelNombre.Location = New System.Drawing.Point(15, 15)
        Me.WinLabelNombre.Multiline = True
        Me.WinLabelNombre.Name = "WinLabelNombre"
        Me.WinLabelNombre.ReadOnly = True
        Me.WinLabelNombre.ResourceKeyForTooltip = Nothing
        Me.WinLabelNombre.Size = New System.Drawing.Size(75, 20)
        Me.WinLabelNombre.TabIndex = 9
        Me.WinLabelNombre.TabStop = False
        Me.WinLabelNombre.Text = "Nombre"
        '
        'WinTextBoxNombre
        '
        Me.WinTextBoxNombre.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.WinTextBoxNombre.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinTextBoxNombre.DecimalNumber = CType(0, Double)
        Me.WinTextBoxNombre.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNombre.Location = New System.Drawing.Point(95, 10)
        Me.WinTextBoxNombre.Name = "WinTextBoxNombre"
        Me.WinTextBoxNombre.NumberOfDecimalDigits = 2
        Me.WinTextBoxNombre.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNombre.Size = New System.Drawing.Size(150, 24)
        Me.WinTextBoxNombre.StoreDecimalNumber = False
        Me.WinTextBoxNombre.TabIndex = 1
        Me.WinTextBoxNombre.Text = ""
        '
        'WinLabelTipoTexto
        '
        Me.WinLabelTipoTexto.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelTipoTexto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTipoTexto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelTipoTexto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelTipoTexto.Location = New System.Drawing.Point(255, 15)
        Me.WinLabelTipoTexto.Multiline = True
        Me.WinLabelTipoTexto.Name = "WinLabelTipoTexto"
        Me.WinLabelTipoTexto.ReadOnly = True
        Me.WinLabelTipoTexto.ResourceKeyForTooltip = Nothing
        Me.WinLabelTipoTexto.Size = New System.Drawing.Size(75, 20)
        Me.WinLabelTipoTexto.TabIndex = 11
        Me.WinLabelTipoTexto.TabStop = False
        Me.WinLabelTipoTexto.Text = "Tipo Texto"
        '
        'WinComboBoxTipos
        '
        Me.WinComboBoxTipos.AutoComplete = False
        Me.WinComboBoxTipos.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.WinComboBoxTipos.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinComboBoxTipos.DisplayMember = Nothing
        Me.WinComboBoxTipos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxTipos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxTipos.Location = New System.Drawing.Point(335, 10)
        Me.WinComboBoxTipos.Name = "WinComboBoxTipos"
        Me.WinComboBoxTipos.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxTipos.Size = New System.Drawing.Size(150, 24)
        Me.WinComboBoxTipos.TabIndex = 2
        Me.WinComboBoxTipos.ValueMember = Nothing
        '
        'FormEditorTextosPredefinidos
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(764, 558)
        Me.Controls.Add(Me.WinComboBoxTipos)
        Me.Controls.Add(Me.WinLabelTipoTexto)
        Me.Controls.Add(Me.WinTextBoxNombre)
        Me.Controls.Add(Me.WinLabelNombre)
        Me.Name = "FormEditorTextosPredefinidos"
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.UcHtmlEditor, 0)
        Me.Controls.SetChildIndex(Me.WinLabelNombre, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxNombre, 0)
        Me.Controls.SetChildIndex(Me.WinLabelTipoTexto, 0)
        Me.Controls.SetChildIndex(Me.WinComboBoxTipos, 0)
        Me.Controls.SetChildIndex(Me.radioSaveAsHTML, 0)
        Me.Controls.SetChildIndex(Me.radioSaveAsPlainText, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
