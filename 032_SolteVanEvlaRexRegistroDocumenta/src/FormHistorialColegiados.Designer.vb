Partial Class FormHistorialColegiados

#Region "Windows Form Designer generated code "
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents listViewColegiados As Gui.Forms.WinListView
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.listViewColegiados = New Gui.Forms.WinListView()
        Me.SuspendLayout()
        '
        'listViewColegiados
        '
        Me.listViewColegiados.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.listViewColegiados.AllowColumnReorder = True
        Me.listViewColegiados.AutoArrange = False
        Me.listViewColegiados.BackColor = System.Drawing.Color.White
        Me.listViewColegiados.Cursor = System.Windows.Forms.Cursors.Hand
        Me.listViewColegiados.FullRowSelect = True
        Me.listViewColegiados.HoverSelection = True
        Me.listViewColegiados.Location = New System.Drawing.Point(16, 16)
        Me.listViewColegiados.Name = "listViewColegiados"
        Me.listViewColegiados.ResourceKeyForToolTip = Nothing
        Me.listViewColegiados.ShowHandCursor = True
        Me.listViewColegiados.Size = New System.Drawing.Size(768, 248)
        Me.listViewColegiados.TabIndex = 1
        Me.listViewColegiados.View = System.Windows.Forms.View.Details
        '
        'FormHistorialColegiados
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(802, 280)
        Me.Controls.Add(Me.listViewColegiados)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormHistorialColegiados"
        Me.Text = "FormHistorialEncargantes"
        Me.Controls.SetChildIndex(Me.listViewColegiados, 0)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
