Partial Public Class WinMsgForm
    Inherits WinForm

    'Override Dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents labelMessage As Gui.Forms.WinLabel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.labelMessage = New Gui.Forms.WinLabel
        Me.SuspendLayout()
        '
        'labelMessage
        '
        Me.labelMessage.AllowChangeColor = False
        Me.labelMessage.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelMessage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMessage.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelMessage.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelMessage.Location = New System.Drawing.Point(88, 32)
        Me.labelMessage.Multiline = True
        Me.labelMessage.Name = "labelMessage"
        Me.labelMessage.ReadOnly = True
        Me.labelMessage.ResourceKeyForTooltip = Nothing
        Me.labelMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.labelMessage.Size = New System.Drawing.Size(256, 88)
        Me.labelMessage.TabIndex = 3
        Me.labelMessage.TabStop = False
        Me.labelMessage.Text = "labelMessage"
        '
        'WinMsgForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(376, 163)
        Me.Controls.Add(Me.labelMessage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "WinMsgForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "WinMsgForm"
        Me.Controls.SetChildIndex(Me.labelMessage, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
