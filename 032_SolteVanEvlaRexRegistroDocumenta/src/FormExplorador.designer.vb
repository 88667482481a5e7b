<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormExplorador
    Inherits Gui.Forms.WinForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Public WithEvents UcExploradorExpedientes1 As UcExploradorExpedientes
    <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
        Me.UcExploradorExpedientes1 = New UcExploradorExpedientes()
        Me.SuspendLayout
        '
        'UcExploradorExpedientes1
        '
        Me.UcExploradorExpedientes1.AllowChangeColor = false
        Me.UcExploradorExpedientes1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top  _
                    Or System.Windows.Forms.AnchorStyles.Bottom)  _
                    Or System.Windows.Forms.AnchorStyles.Left)  _
                    Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.UcExploradorExpedientes1.BackColor = System.Drawing.Color.FromArgb(CType(CType(251,Byte),Integer), CType(CType(251,Byte),Integer), CType(CType(253,Byte),Integer))
        Me.UcExploradorExpedientes1.Location = New System.Drawing.Point(0, 0)
        Me.UcExploradorExpedientes1.Modo = UcExploradorExpedientes.TiposModo.Expedientes
        Me.UcExploradorExpedientes1.Name = "UcExploradorExpedientes1"
        Me.UcExploradorExpedientes1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.UcExploradorExpedientes1.Size = New System.Drawing.Size(376, 570)
        Me.UcExploradorExpedientes1.TabIndex = 32
        Me.UcExploradorExpedientes1.TipoExplorador = UcExploradorExpedientes.TiposExplorador.Mdi
        '
        'FormExplorador
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(376, 570)
        Me.ControlBox = false
        Me.Controls.Add(Me.UcExploradorExpedientes1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximizeBox = false
        Me.Name = "FormExplorador"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Tag = ""
        Me.Controls.SetChildIndex(Me.UcExploradorExpedientes1, 0)
        Me.ResumeLayout(false)

End Sub
End Class
