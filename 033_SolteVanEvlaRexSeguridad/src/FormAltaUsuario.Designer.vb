<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAltaUsuario
    Inherits Gui.Forms.WinForm

#Region "Código generado por el Diseñador de Windows Forms "

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents WinLabelUsuario As Gui.Forms.WinLabel
    Public WithEvents WinTextBoxUsuario As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelContrasena As Gui.Forms.WinLabel
    Public WithEvents WinTextBoxContrasena As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelConfirmar As Gui.Forms.WinLabel
    Public WithEvents WinTextBoxConfirmar As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelNIF As Gui.Forms.WinLabel
    Public WithEvents WinTextBoxNIF As Gui.Forms.WinTextBox
    Public WithEvents WinLabelDelegacion As Gui.Forms.WinLabel
    Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Public WithEvents WinComboBoxDelegacion As Gui.Forms.WinComboBox
    Public WithEvents WinPictureBoxEncabezado As Gui.Forms.WinPictureBox

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WinLabelUsuario = New Gui.Forms.WinLabel
        Me.WinTextBoxUsuario = New Gui.Forms.WinTextBox
        Me.WinLabelContrasena = New Gui.Forms.WinLabel
        Me.WinTextBoxContrasena = New Gui.Forms.WinTextBox
        Me.WinLabelConfirmar = New Gui.Forms.WinLabel
        Me.WinTextBoxConfirmar = New Gui.Forms.WinTextBox
        Me.WinLabelNIF = New Gui.Forms.WinLabel
        Me.WinTextBoxNIF = New Gui.Forms.WinTextBox
        Me.WinLabelDelegacion = New Gui.Forms.WinLabel
        Me.WinComboBoxDelegacion = New Gui.Forms.WinComboBox
        Me.WinButtonAceptar = New Gui.Forms.WinButton
        Me.WinButtonCancelar = New Gui.Forms.WinButton
        Me.WinPictureBoxEncabezado = New Gui.Forms.WinPictureBox
        Me.SuspendLayout()
        '
        'WinLabelUsuario
        '
        Me.WinLabelUsuario.AllowChangeColor = False
        Me.WinLabelUsuario.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.WinLabelUsuario.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelUsuario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelUsuario.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelUsuario.Location = New System.Drawing.Point(65, 85)
        Me.WinLabelUsuario.Multiline = True
        Me.WinLabelUsuario.Name = "WinLabelUsuario"
        Me.WinLabelUsuario.ReadOnly = True
        Me.WinLabelUsuario.ResourceKeyForTooltip = Nothing
        Me.WinLabelUsuario.Size = New System.Drawing.Size(155, 16)
        Me.WinLabelUsuario.TabIndex = 0
        Me.WinLabelUsuario.TabStop = False
        Me.WinLabelUsuario.Text = "Usuario:"
        '
        'WinTextBoxUsuario
        '
        Me.WinTextBoxUsuario.AllowChangeColor = False
        Me.WinTextBoxUsuario.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.WinTextBoxUsuario.DecimalNumber = 0.0R
        Me.WinTextBoxUsuario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxUsuario.Location = New System.Drawing.Point(230, 75)
        Me.WinTextBoxUsuario.MaxLength = 50
        Me.WinTextBoxUsuario.Name = "WinTextBoxUsuario"
        Me.WinTextBoxUsuario.NumberOfDecimalDigits = 2
        Me.WinTextBoxUsuario.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxUsuario.Size = New System.Drawing.Size(162, 24)
        Me.WinTextBoxUsuario.StoreDecimalNumber = False
        Me.WinTextBoxUsuario.TabIndex = 1
        Me.WinTextBoxUsuario.Text = ""
        '
        'WinLabelContrasena
        '
        Me.WinLabelContrasena.AllowChangeColor = False
        Me.WinLabelContrasena.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.WinLabelContrasena.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelContrasena.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelContrasena.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelContrasena.Location = New System.Drawing.Point(65, 170)
        Me.WinLabelContrasena.Multiline = True
        Me.WinLabelContrasena.Name = "WinLabelContrasena"
        Me.WinLabelContrasena.ReadOnly = True
        Me.WinLabelContrasena.ResourceKeyForTooltip = Nothing
        Me.WinLabelContrasena.Size = New System.Drawing.Size(155, 20)
        Me.WinLabelContrasena.TabIndex = 6
        Me.WinLabelContrasena.TabStop = False
        Me.WinLabelContrasena.Text = "3"
        '
        'WinTextBoxContrasena
        '
        Me.WinTextBoxContrasena.AllowChangeColor = False
        Me.WinTextBoxContrasena.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.WinTextBoxContrasena.DecimalNumber = 0.0R
        Me.WinTextBoxContrasena.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxContrasena.Location = New System.Drawing.Point(230, 165)
        Me.WinTextBoxContrasena.MaxLength = 15
        Me.WinTextBoxContrasena.Name = "WinTextBoxContrasena"
        Me.WinTextBoxContrasena.NumberOfDecimalDigits = 2
        Me.WinTextBoxContrasena.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.WinTextBoxContrasena.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxContrasena.Size = New System.Drawing.Size(162, 24)
        Me.WinTextBoxContrasena.StoreDecimalNumber = False
        Me.WinTextBoxContrasena.TabIndex = 7
        Me.WinTextBoxContrasena.Text = ""
        '
        'WinLabelConfirmar
        '
        Me.WinLabelConfirmar.AllowChangeColor = False
        Me.WinLabelConfirmar.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.WinLabelConfirmar.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelConfirmar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelConfirmar.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelConfirmar.Location = New System.Drawing.Point(65, 200)
        Me.WinLabelConfirmar.Multiline = True
        Me.WinLabelConfirmar.Name = "WinLabelConfirmar"
        Me.WinLabelConfirmar.ReadOnly = True
        Me.WinLabelConfirmar.ResourceKeyForTooltip = Nothing
        Me.WinLabelConfirmar.Size = New System.Drawing.Size(155, 20)
        Me.WinLabelConfirmar.TabIndex = 8
        Me.WinLabelConfirmar.TabStop = False
        Me.WinLabelConfirmar.Text = "4"
        '
        'WinTextBoxConfirmar
        '
        Me.WinTextBoxConfirmar.AllowChangeColor = False
        Me.WinTextBoxConfirmar.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.WinTextBoxConfirmar.DecimalNumber = 0.0R
        Me.WinTextBoxConfirmar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxConfirmar.Location = New System.Drawing.Point(230, 195)
        Me.WinTextBoxConfirmar.MaxLength = 15
        Me.WinTextBoxConfirmar.Name = "WinTextBoxConfirmar"
        Me.WinTextBoxConfirmar.NumberOfDecimalDigits = 2
        Me.WinTextBoxConfirmar.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.WinTextBoxConfirmar.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxConfirmar.Size = New System.Drawing.Size(162, 24)
        Me.WinTextBoxConfirmar.StoreDecimalNumber = False
        Me.WinTextBoxConfirmar.TabIndex = 9
        Me.WinTextBoxConfirmar.Text = ""
        '
        'WinLabelNIF
        '
        Me.WinLabelNIF.AllowChangeColor = False
        Me.WinLabelNIF.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.WinLabelNIF.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNIF.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelNIF.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelNIF.Location = New System.Drawing.Point(65, 110)
        Me.WinLabelNIF.Multiline = True
        Me.WinLabelNIF.Name = "WinLabelNIF"
        Me.WinLabelNIF.ReadOnly = True
        Me.WinLabelNIF.ResourceKeyForTooltip = Nothing
        Me.WinLabelNIF.Size = New System.Drawing.Size(155, 20)
        Me.WinLabelNIF.TabIndex = 2
        Me.WinLabelNIF.TabStop = False
        Me.WinLabelNIF.Text = "1"
        '
        'WinTextBoxNIF
        '
        Me.WinTextBoxNIF.AllowChangeColor = False
        Me.WinTextBoxNIF.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.WinTextBoxNIF.DecimalNumber = 0.0R
        Me.WinTextBoxNIF.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNIF.Location = New System.Drawing.Point(230, 105)
        Me.WinTextBoxNIF.MaxLength = 15
        Me.WinTextBoxNIF.Name = "WinTextBoxNIF"
        Me.WinTextBoxNIF.NumberOfDecimalDigits = 2
        Me.WinTextBoxNIF.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNIF.Size = New System.Drawing.Size(162, 24)
        Me.WinTextBoxNIF.StoreDecimalNumber = False
        Me.WinTextBoxNIF.TabIndex = 3
        Me.WinTextBoxNIF.Text = ""
        '
        'WinLabelDelegacion
        '
        Me.WinLabelDelegacion.AllowChangeColor = False
        Me.WinLabelDelegacion.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.WinLabelDelegacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelDelegacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelDelegacion.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelDelegacion.Location = New System.Drawing.Point(65, 140)
        Me.WinLabelDelegacion.Multiline = True
        Me.WinLabelDelegacion.Name = "WinLabelDelegacion"
        Me.WinLabelDelegacion.ReadOnly = True
        Me.WinLabelDelegacion.ResourceKeyForTooltip = Nothing
        Me.WinLabelDelegacion.Size = New System.Drawing.Size(155, 20)
        Me.WinLabelDelegacion.TabIndex = 4
        Me.WinLabelDelegacion.TabStop = False
        Me.WinLabelDelegacion.Text = "2"
        '
        'WinComboBoxDelegacion
        '
        Me.WinComboBoxDelegacion.AllowChangeColor = False
        Me.WinComboBoxDelegacion.AutoComplete = False
        Me.WinComboBoxDelegacion.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.WinComboBoxDelegacion.DisplayMember = Nothing
        Me.WinComboBoxDelegacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxDelegacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxDelegacion.Location = New System.Drawing.Point(230, 135)
        Me.WinComboBoxDelegacion.Name = "WinComboBoxDelegacion"
        Me.WinComboBoxDelegacion.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxDelegacion.Size = New System.Drawing.Size(162, 24)
        Me.WinComboBoxDelegacion.TabIndex = 5
        Me.WinComboBoxDelegacion.ValueMember = Nothing
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(175, 230)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(100, 25)
        Me.WinButtonAceptar.TabIndex = 10
        Me.WinButtonAceptar.Text = "Aceptar"
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(280, 230)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(100, 25)
        Me.WinButtonCancelar.TabIndex = 11
        Me.WinButtonCancelar.Text = "Cancelar"
        '
        'WinPictureBoxEncabezado
        '
        Me.WinPictureBoxEncabezado.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinPictureBoxEncabezado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPictureBoxEncabezado.Location = New System.Drawing.Point(-60, -5)
        Me.WinPictureBoxEncabezado.Name = "WinPictureBoxEncabezado"
        Me.WinPictureBoxEncabezado.ResourceKeyForTooltip = Nothing
        Me.WinPictureBoxEncabezado.Size = New System.Drawing.Size(515, 65)
        Me.WinPictureBoxEncabezado.TabIndex = 25
        Me.WinPictureBoxEncabezado.TabStop = False
        '
        'FormAltaUsuario
        '
        Me.AcceptButton = Me.WinButtonAceptar
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.WinButtonCancelar
        Me.ClientSize = New System.Drawing.Size(424, 263)
        Me.Controls.Add(Me.WinPictureBoxEncabezado)
        Me.Controls.Add(Me.WinButtonCancelar)
        Me.Controls.Add(Me.WinButtonAceptar)
        Me.Controls.Add(Me.WinComboBoxDelegacion)
        Me.Controls.Add(Me.WinLabelDelegacion)
        Me.Controls.Add(Me.WinTextBoxNIF)
        Me.Controls.Add(Me.WinLabelNIF)
        Me.Controls.Add(Me.WinTextBoxConfirmar)
        Me.Controls.Add(Me.WinLabelConfirmar)
        Me.Controls.Add(Me.WinTextBoxContrasena)
        Me.Controls.Add(Me.WinLabelContrasena)
        Me.Controls.Add(Me.WinTextBoxUsuario)
        Me.Controls.Add(Me.WinLabelUsuario)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAltaUsuario"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FormAltaUsuario"
        Me.Controls.SetChildIndex(Me.WinLabelUsuario, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxUsuario, 0)
        Me.Controls.SetChildIndex(Me.WinLabelContrasena, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxContrasena, 0)
        Me.Controls.SetChildIndex(Me.WinLabelConfirmar, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxConfirmar, 0)
        Me.Controls.SetChildIndex(Me.WinLabelNIF, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxNIF, 0)
        Me.Controls.SetChildIndex(Me.WinLabelDelegacion, 0)
        Me.Controls.SetChildIndex(Me.WinComboBoxDelegacion, 0)
        Me.Controls.SetChildIndex(Me.WinButtonAceptar, 0)
        Me.Controls.SetChildIndex(Me.WinButtonCancelar, 0)
        Me.Controls.SetChildIndex(Me.WinPictureBoxEncabezado, 0)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
