Partial Class Form1
    Inherits Gui.Forms.WinForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents buttonTest As System.Windows.Forms.Button
    Friend WithEvents TextboxCodigo As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.buttonTest = New System.Windows.Forms.Button()
        Me.TextboxCodigo = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'buttonTest
        '
        Me.buttonTest.Location = New System.Drawing.Point(88, 128)
        Me.buttonTest.Name = "buttonTest"
        Me.buttonTest.Size = New System.Drawing.Size(104, 23)
        Me.buttonTest.TabIndex = 6
        Me.buttonTest.Text = "Test"
        '
        'TextboxCodigo
        '
        Me.TextboxCodigo.Location = New System.Drawing.Point(90, 82)
        Me.TextboxCodigo.Name = "TextboxCodigo"
        Me.TextboxCodigo.TabIndex = 5
        Me.TextboxCodigo.Text = "Codigo"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(88, 184)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(104, 23)
        Me.Button1.TabIndex = 7
        Me.Button1.Text = "Datos"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.buttonTest)
        Me.Controls.Add(Me.TextboxCodigo)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.Controls.SetChildIndex(Me.TextboxCodigo, 0)
        Me.Controls.SetChildIndex(Me.buttonTest, 0)
        Me.Controls.SetChildIndex(Me.Button1, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
