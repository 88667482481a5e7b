Partial Class wizardPlantillas0
#Region " Código generado por el Diseñador de Windows Forms "

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents WinLabelTexto As Gui.Forms.WinLabel

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WinLabelTexto = New Gui.Forms.WinLabel
        Me.SuspendLayout()
        '
        'WinLabelTexto
        '
        Me.WinLabelTexto.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.WinLabelTexto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTexto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelTexto.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelTexto.Location = New System.Drawing.Point(10, 10)
        Me.WinLabelTexto.Multiline = True
        Me.WinLabelTexto.Name = "WinLabelTexto"
        Me.WinLabelTexto.ReadOnly = True
        Me.WinLabelTexto.ResourceKeyForTooltip = Nothing
        Me.WinLabelTexto.Size = New System.Drawing.Size(385, 90)
        Me.WinLabelTexto.TabIndex = 0
        Me.WinLabelTexto.TabStop = False
        Me.WinLabelTexto.Text = ""
        '
        'wizardPlantillas0
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.Controls.Add(Me.WinLabelTexto)
        Me.Name = "wizardPlantillas0"
        Me.Size = New System.Drawing.Size(405, 180)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
