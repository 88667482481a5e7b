Partial Public Class FormHistorialEncargantes
    Inherits Gui.Forms.WinForm

    ''' <summary>
    ''' Limpiar los recursos que se estén utilizando.
    ''' </summary>
    ''' <param name="disposing">True si los recursos gestionados se deben desechar; false en caso contrario.</param>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents listViewEncargantes As Gui.Forms.WinListView
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Método necesario para admitir el Diseñador. No se puede modificar
    ''' el contenido de este método con el editor de código.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.listViewEncargantes = New Gui.Forms.WinListView()
        Me.SuspendLayout()
        '
        'listViewEncargantes
        '
        Me.listViewEncargantes.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.listViewEncargantes.AllowColumnReorder = True
        Me.listViewEncargantes.BackColor = System.Drawing.Color.White
        Me.listViewEncargantes.Cursor = System.Windows.Forms.Cursors.Hand
        Me.listViewEncargantes.FullRowSelect = True
        Me.listViewEncargantes.HoverSelection = True
        Me.listViewEncargantes.Location = New System.Drawing.Point(16, 16)
        Me.listViewEncargantes.Name = "listViewEncargantes"
        Me.listViewEncargantes.ResourceKeyForToolTip = Nothing
        Me.listViewEncargantes.ShowHandCursor = True
        Me.listViewEncargantes.Size = New System.Drawing.Size(736, 248)
        Me.listViewEncargantes.TabIndex = 1
        Me.listViewEncargantes.View = System.Windows.Forms.View.Details
        '
        'FormHistorialEncargantes
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(770, 280)
        Me.Controls.Add(Me.listViewEncargantes)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormHistorialEncargantes"
        Me.Controls.SetChildIndex(Me.listViewEncargantes, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
