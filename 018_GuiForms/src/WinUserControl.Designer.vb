<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WinUserControl
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.

#Region "Component Designer generated code "

    Private Sub InitializeComponent()
        '
        'WinUserControl
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Name = "WinUserControl"
        Me.Size = New System.Drawing.Size(488, 238)

    End Sub

#End Region

End Class
