<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wizardArquitectoDeDocumento0
    Inherits Gui.Forms.WinUserControl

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
    Friend WithEvents WinLabelTextExplicacion As Gui.Forms.WinLabel

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Friend WithEvents WinLabelPaso1 As Gui.Forms.WinLabel
    Friend WithEvents WinLabelPaso2 As Gui.Forms.WinLabel
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WinLabelTextExplicacion = New Gui.Forms.WinLabel
        Me.WinLabelPaso1 = New Gui.Forms.WinLabel
        Me.WinLabelPaso2 = New Gui.Forms.WinLabel
        Me.SuspendLayout()
        '
        'WinLabelTextExplicacion
        '
        Me.WinLabelTextExplicacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelTextExplicacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTextExplicacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelTextExplicacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelTextExplicacion.Location = New System.Drawing.Point(10, 35)
        Me.WinLabelTextExplicacion.Multiline = True
        Me.WinLabelTextExplicacion.Name = "WinLabelTextExplicacion"
        Me.WinLabelTextExplicacion.ReadOnly = True
        Me.WinLabelTextExplicacion.ResourceKeyForTooltip = Nothing
        Me.WinLabelTextExplicacion.Size = New System.Drawing.Size(450, 40)
        Me.WinLabelTextExplicacion.TabIndex = 0
        Me.WinLabelTextExplicacion.TabStop = False
        Me.WinLabelTextExplicacion.Text = ""
        '
        'WinLabelPaso1
        '
        Me.WinLabelPaso1.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelPaso1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelPaso1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelPaso1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelPaso1.Location = New System.Drawing.Point(10, 80)
        Me.WinLabelPaso1.Multiline = True
        Me.WinLabelPaso1.Name = "WinLabelPaso1"
        Me.WinLabelPaso1.ReadOnly = True
        Me.WinLabelPaso1.ResourceKeyForTooltip = Nothing
        Me.WinLabelPaso1.Size = New System.Drawing.Size(450, 40)
        Me.WinLabelPaso1.TabIndex = 1
        Me.WinLabelPaso1.TabStop = False
        Me.WinLabelPaso1.Text = ""
        '
        'WinLabelPaso2
        '
        Me.WinLabelPaso2.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelPaso2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelPaso2.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelPaso2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelPaso2.Location = New System.Drawing.Point(10, 125)
        Me.WinLabelPaso2.Multiline = True
        Me.WinLabelPaso2.Name = "WinLabelPaso2"
        Me.WinLabelPaso2.ReadOnly = True
        Me.WinLabelPaso2.ResourceKeyForTooltip = Nothing
        Me.WinLabelPaso2.Size = New System.Drawing.Size(450, 40)
        Me.WinLabelPaso2.TabIndex = 2
        Me.WinLabelPaso2.TabStop = False
        Me.WinLabelPaso2.Text = ""
        '
        'wizardArquitectoDeDocumento0
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Controls.Add(Me.WinLabelPaso2)
        Me.Controls.Add(Me.WinLabelPaso1)
        Me.Controls.Add(Me.WinLabelTextExplicacion)
        Me.Name = "wizardArquitectoDeDocumento0"
        Me.Size = New System.Drawing.Size(550, 335)
        Me.ResumeLayout(False)

    End Sub

End Class
