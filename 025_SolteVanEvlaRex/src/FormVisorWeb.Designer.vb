<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormVisorWeb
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
    Friend WithEvents WinWebBrowser1 As Gui.Forms.WinWebBrowser

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WinWebBrowser1 = New Gui.Forms.WinWebBrowser()
        Me.SuspendLayout()
        '
        'WinWebBrowser1
        '
        Me.WinWebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WinWebBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.WinWebBrowser1.Name = "WinWebBrowser1"
        Me.WinWebBrowser1.Size = New System.Drawing.Size(456, 256)
        Me.WinWebBrowser1.TabIndex = 1
        '
        'FormVisorWeb
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(488, 256)
        Me.Controls.Add(Me.WinWebBrowser1)
        Me.Name = "FormVisorWeb"
        Me.Text = "FormVisorWeb"
        Me.Controls.SetChildIndex(Me.WinWebBrowser1, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
