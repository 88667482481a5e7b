Partial Public Class FormAutenticacion
    Inherits Gui.Forms.WinForm

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents WinLabelUsuario As Gui.Forms.WinLabel
    Friend WithEvents TextUsuario As System.Windows.Forms.TextBox
    Friend WithEvents WinLabelContrasena As Gui.Forms.WinLabel
    Friend WithEvents TextContrasena As System.Windows.Forms.TextBox
    Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Public WithEvents WinPictureBoxLogo As Gui.Forms.WinPictureBox
    Public WithEvents WinPictureBoxEncabezado As Gui.Forms.WinPictureBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormAutenticacion))
        Me.WinLabelUsuario = New Gui.Forms.WinLabel
        Me.TextUsuario = New System.Windows.Forms.TextBox
        Me.WinLabelContrasena = New Gui.Forms.WinLabel
        Me.TextContrasena = New System.Windows.Forms.TextBox
        Me.WinButtonAceptar = New Gui.Forms.WinButton
        Me.WinButtonCancelar = New Gui.Forms.WinButton
        Me.WinPictureBoxLogo = New Gui.Forms.WinPictureBox
        Me.WinPictureBoxEncabezado = New Gui.Forms.WinPictureBox
        CType(Me.WinPictureBoxLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinPictureBoxEncabezado, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WinLabelUsuario
        '
        Me.WinLabelUsuario.AllowChangeColor = False
        Me.WinLabelUsuario.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelUsuario.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelUsuario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelUsuario.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelUsuario.Location = New System.Drawing.Point(110, 75)
        Me.WinLabelUsuario.Multiline = True
        Me.WinLabelUsuario.Name = "WinLabelUsuario"
        Me.WinLabelUsuario.ReadOnly = True
        Me.WinLabelUsuario.ResourceKeyForTooltip = Nothing
        Me.WinLabelUsuario.Size = New System.Drawing.Size(55, 17)
        Me.WinLabelUsuario.TabIndex = 0
        Me.WinLabelUsuario.TabStop = False
        Me.WinLabelUsuario.Text = "Usuario:"
        '
        'TextUsuario
        '
        Me.TextUsuario.Location = New System.Drawing.Point(185, 75)
        Me.TextUsuario.MaxLength = 50
        Me.TextUsuario.Name = "TextUsuario"
        Me.TextUsuario.Size = New System.Drawing.Size(175, 20)
        Me.TextUsuario.TabIndex = 0
        '
        'WinLabelContrasena
        '
        Me.WinLabelContrasena.AllowChangeColor = False
        Me.WinLabelContrasena.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelContrasena.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelContrasena.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelContrasena.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelContrasena.Location = New System.Drawing.Point(110, 105)
        Me.WinLabelContrasena.Multiline = True
        Me.WinLabelContrasena.Name = "WinLabelContrasena"
        Me.WinLabelContrasena.ReadOnly = True
        Me.WinLabelContrasena.ResourceKeyForTooltip = Nothing
        Me.WinLabelContrasena.Size = New System.Drawing.Size(78, 17)
        Me.WinLabelContrasena.TabIndex = 2
        Me.WinLabelContrasena.TabStop = False
        Me.WinLabelContrasena.Text = "Contraseña:"
        '
        'TextContrasena
        '
        Me.TextContrasena.Location = New System.Drawing.Point(185, 105)
        Me.TextContrasena.MaxLength = 50
        Me.TextContrasena.Name = "TextContrasena"
        Me.TextContrasena.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextContrasena.Size = New System.Drawing.Size(175, 20)
        Me.TextContrasena.TabIndex = 1
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.BackColor = System.Drawing.Color.Aqua
        Me.WinButtonAceptar.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(200, 135)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(75, 22)
        Me.WinButtonAceptar.TabIndex = 2
        Me.WinButtonAceptar.Text = "Aceptar"
        Me.WinButtonAceptar.UseVisualStyleBackColor = False
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.BackColor = System.Drawing.Color.Aqua
        Me.WinButtonCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(280, 135)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(75, 22)
        Me.WinButtonCancelar.TabIndex = 3
        Me.WinButtonCancelar.Text = "Cancelar"
        Me.WinButtonCancelar.UseVisualStyleBackColor = False
        '
        'WinPictureBoxLogo
        '
        Me.WinPictureBoxLogo.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinPictureBoxLogo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPictureBoxLogo.Location = New System.Drawing.Point(24, 68)
        Me.WinPictureBoxLogo.Name = "WinPictureBoxLogo"
        Me.WinPictureBoxLogo.ResourceKeyForTooltip = Nothing
        Me.WinPictureBoxLogo.Size = New System.Drawing.Size(76, 101)
        Me.WinPictureBoxLogo.TabIndex = 23
        Me.WinPictureBoxLogo.TabStop = False
        '
        'WinPictureBoxEncabezado
        '
        Me.WinPictureBoxEncabezado.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinPictureBoxEncabezado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPictureBoxEncabezado.Location = New System.Drawing.Point(-80, -10)
        Me.WinPictureBoxEncabezado.Name = "WinPictureBoxEncabezado"
        Me.WinPictureBoxEncabezado.ResourceKeyForTooltip = Nothing
        Me.WinPictureBoxEncabezado.Size = New System.Drawing.Size(515, 65)
        Me.WinPictureBoxEncabezado.TabIndex = 24
        Me.WinPictureBoxEncabezado.TabStop = False
        '
        'FormAutenticacion
        '
        Me.AcceptButton = Me.WinButtonAceptar
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.WinButtonCancelar
        Me.ClientSize = New System.Drawing.Size(384, 203)
        Me.ControlBox = False
        Me.Controls.Add(Me.WinPictureBoxEncabezado)
        Me.Controls.Add(Me.WinPictureBoxLogo)
        Me.Controls.Add(Me.WinButtonCancelar)
        Me.Controls.Add(Me.WinButtonAceptar)
        Me.Controls.Add(Me.TextContrasena)
        Me.Controls.Add(Me.WinLabelContrasena)
        Me.Controls.Add(Me.WinLabelUsuario)
        Me.Controls.Add(Me.TextUsuario)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        ' The form's .resx is not among the sources: without it the form keeps the default icon.
        Try
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAutenticacion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form Autenticacion"
        Me.Controls.SetChildIndex(Me.TextUsuario, 0)
        Me.Controls.SetChildIndex(Me.WinLabelUsuario, 0)
        Me.Controls.SetChildIndex(Me.WinLabelContrasena, 0)
        Me.Controls.SetChildIndex(Me.TextContrasena, 0)
        Me.Controls.SetChildIndex(Me.WinButtonAceptar, 0)
        Me.Controls.SetChildIndex(Me.WinButtonCancelar, 0)
        Me.Controls.SetChildIndex(Me.WinPictureBoxLogo, 0)
        Me.Controls.SetChildIndex(Me.WinPictureBoxEncabezado, 0)
        CType(Me.WinPictureBoxLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinPictureBoxEncabezado, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
