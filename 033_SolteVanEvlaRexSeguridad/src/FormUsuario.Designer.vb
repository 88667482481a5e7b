Partial Class FormUsuario
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    Friend WithEvents WinLabelUsuario As Gui.Forms.WinLabel
    Friend WithEvents TextUsuario As System.Windows.Forms.TextBox
    Friend WithEvents WinLabelContrasena As Gui.Forms.WinLabel
    Friend WithEvents TextContrasena As System.Windows.Forms.TextBox
    Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents WinLabelConfirmar As Gui.Forms.WinLabel
    Friend WithEvents TextBoxConfirmar As System.Windows.Forms.TextBox
    Public WithEvents WinPictureboxLogo As Gui.Forms.WinPictureBox
    Public WithEvents WinPictureBoxEncabezado As Gui.Forms.WinPictureBox

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormUsuario))
        Me.TextUsuario = New System.Windows.Forms.TextBox
        Me.TextContrasena = New System.Windows.Forms.TextBox
        Me.WinButtonAceptar = New Gui.Forms.WinButton
        Me.WinButtonCancelar = New Gui.Forms.WinButton
        Me.TextBoxConfirmar = New System.Windows.Forms.TextBox
        Me.WinPictureboxLogo = New Gui.Forms.WinPictureBox
        Me.WinPictureBoxEncabezado = New Gui.Forms.WinPictureBox
        Me.WinLabelUsuario = New Gui.Forms.WinLabel
        Me.WinLabelContrasena = New Gui.Forms.WinLabel
        Me.WinLabelConfirmar = New Gui.Forms.WinLabel
        CType(Me.WinPictureboxLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinPictureBoxEncabezado, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TextUsuario
        '
        Me.TextUsuario.Location = New System.Drawing.Point(185, 70)
        Me.TextUsuario.MaxLength = 50
        Me.TextUsuario.Name = "TextUsuario"
        Me.TextUsuario.Size = New System.Drawing.Size(165, 20)
        Me.TextUsuario.TabIndex = 0
        '
        'TextContrasena
        '
        Me.TextContrasena.Location = New System.Drawing.Point(185, 100)
        Me.TextContrasena.MaxLength = 50
        Me.TextContrasena.Name = "TextContrasena"
        Me.TextContrasena.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextContrasena.Size = New System.Drawing.Size(165, 20)
        Me.TextContrasena.TabIndex = 1
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.BackColor = System.Drawing.Color.Aqua
        Me.WinButtonAceptar.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(195, 160)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(75, 22)
        Me.WinButtonAceptar.TabIndex = 3
        Me.WinButtonAceptar.Text = "Aceptar"
        Me.WinButtonAceptar.UseVisualStyleBackColor = False
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.BackColor = System.Drawing.Color.Aqua
        Me.WinButtonCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(275, 160)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(75, 22)
        Me.WinButtonCancelar.TabIndex = 4
        Me.WinButtonCancelar.Text = "Cancelar"
        Me.WinButtonCancelar.UseVisualStyleBackColor = False
        '
        'TextBoxConfirmar
        '
        Me.TextBoxConfirmar.Location = New System.Drawing.Point(185, 130)
        Me.TextBoxConfirmar.MaxLength = 50
        Me.TextBoxConfirmar.Name = "TextBoxConfirmar"
        Me.TextBoxConfirmar.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxConfirmar.Size = New System.Drawing.Size(165, 20)
        Me.TextBoxConfirmar.TabIndex = 2
        '
        'WinPictureboxLogo
        '
        Me.WinPictureboxLogo.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinPictureboxLogo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPictureboxLogo.Location = New System.Drawing.Point(10, 64)
        Me.WinPictureboxLogo.Name = "WinPictureboxLogo"
        Me.WinPictureboxLogo.ResourceKeyForTooltip = Nothing
        Me.WinPictureboxLogo.Size = New System.Drawing.Size(90, 115)
        Me.WinPictureboxLogo.TabIndex = 25
        Me.WinPictureboxLogo.TabStop = False
        '
        'WinPictureBoxEncabezado
        '
        Me.WinPictureBoxEncabezado.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinPictureBoxEncabezado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPictureBoxEncabezado.Location = New System.Drawing.Point(-80, -10)
        Me.WinPictureBoxEncabezado.Name = "WinPictureBoxEncabezado"
        Me.WinPictureBoxEncabezado.ResourceKeyForTooltip = Nothing
        Me.WinPictureBoxEncabezado.Size = New System.Drawing.Size(515, 65)
        Me.WinPictureBoxEncabezado.TabIndex = 26
        Me.WinPictureBoxEncabezado.TabStop = False
        '
        'WinLabelUsuario
        '
        Me.WinLabelUsuario.AllowChangeColor = False
        Me.WinLabelUsuario.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelUsuario.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelUsuario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelUsuario.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelUsuario.Location = New System.Drawing.Point(110, 70)
        Me.WinLabelUsuario.Multiline = True
        Me.WinLabelUsuario.Name = "WinLabelUsuario"
        Me.WinLabelUsuario.ReadOnly = True
        Me.WinLabelUsuario.ResourceKeyForTooltip = Nothing
        Me.WinLabelUsuario.Size = New System.Drawing.Size(55, 17)
        Me.WinLabelUsuario.TabIndex = 0
        Me.WinLabelUsuario.TabStop = False
        Me.WinLabelUsuario.Text = "Usuario:"
        '
        'WinLabelContrasena
        '
        Me.WinLabelContrasena.AllowChangeColor = False
        Me.WinLabelContrasena.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelContrasena.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelContrasena.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelContrasena.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelContrasena.Location = New System.Drawing.Point(110, 100)
        Me.WinLabelContrasena.Multiline = True
        Me.WinLabelContrasena.Name = "WinLabelContrasena"
        Me.WinLabelContrasena.ReadOnly = True
        Me.WinLabelContrasena.ResourceKeyForTooltip = Nothing
        Me.WinLabelContrasena.Size = New System.Drawing.Size(78, 17)
        Me.WinLabelContrasena.TabIndex = 2
        Me.WinLabelContrasena.TabStop = False
        Me.WinLabelContrasena.Text = "Contraseña:"
        '
        'WinLabelConfirmar
        '
        Me.WinLabelConfirmar.AllowChangeColor = False
        Me.WinLabelConfirmar.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelConfirmar.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelConfirmar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelConfirmar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelConfirmar.Location = New System.Drawing.Point(110, 130)
        Me.WinLabelConfirmar.Multiline = True
        Me.WinLabelConfirmar.Name = "WinLabelConfirmar"
        Me.WinLabelConfirmar.ReadOnly = True
        Me.WinLabelConfirmar.ResourceKeyForTooltip = Nothing
        Me.WinLabelConfirmar.Size = New System.Drawing.Size(78, 17)
        Me.WinLabelConfirmar.TabIndex = 2
        Me.WinLabelConfirmar.TabStop = False
        Me.WinLabelConfirmar.Text = "Confirmar:"
        '
        'FormUsuario
        '
        Me.AcceptButton = Me.WinButtonAceptar
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.WinButtonCancelar
        Me.ClientSize = New System.Drawing.Size(384, 203)
        Me.ControlBox = False
        Me.Controls.Add(Me.TextUsuario)
        Me.Controls.Add(Me.WinPictureBoxEncabezado)
        Me.Controls.Add(Me.WinPictureboxLogo)
        Me.Controls.Add(Me.TextBoxConfirmar)
        Me.Controls.Add(Me.WinButtonCancelar)
        Me.Controls.Add(Me.WinButtonAceptar)
        Me.Controls.Add(Me.TextContrasena)
        Me.Controls.Add(Me.WinLabelUsuario)
        Me.Controls.Add(Me.WinLabelContrasena)
        Me.Controls.Add(Me.WinLabelConfirmar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        ' The form's .resx is not among the sources: without it the form keeps the default icon.
        Try
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormUsuario"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FormUsuario"
        Me.Controls.SetChildIndex(Me.WinLabelConfirmar, 0)
        Me.Controls.SetChildIndex(Me.WinLabelContrasena, 0)
        Me.Controls.SetChildIndex(Me.WinLabelUsuario, 0)
        Me.Controls.SetChildIndex(Me.TextContrasena, 0)
        Me.Controls.SetChildIndex(Me.WinButtonAceptar, 0)
        Me.Controls.SetChildIndex(Me.WinButtonCancelar, 0)
        Me.Controls.SetChildIndex(Me.TextBoxConfirmar, 0)
        Me.Controls.SetChildIndex(Me.WinPictureboxLogo, 0)
        Me.Controls.SetChildIndex(Me.WinPictureBoxEncabezado, 0)
        Me.Controls.SetChildIndex(Me.TextUsuario, 0)
        CType(Me.WinPictureboxLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinPictureBoxEncabezado, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
