Option Strict On
Option Explicit On

Partial Public Class FormFasesESS
    Inherits Gui.Forms.WinForm

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer = Nothing

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents labelFases As Gui.Forms.WinLabel
    Friend WithEvents listViewFases As Gui.Forms.WinListView

    Friend WithEvents labelCarpeta As Gui.Forms.WinLabel
    Friend WithEvents labelExpediente As Gui.Forms.WinLabel
    Friend WithEvents labelNombreCarpeta As Gui.Forms.WinLabel
    Friend WithEvents labelCodigoExpediente As Gui.Forms.WinLabel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.listViewFases = New Gui.Forms.WinListView
        Me.labelFases = New Gui.Forms.WinLabel
        Me.labelCarpeta = New Gui.Forms.WinLabel

        Me.labelExpediente = New Gui.Forms.WinLabel
        Me.labelNombreCarpeta = New Gui.Forms.WinLabel
        Me.labelCodigoExpediente = New Gui.Forms.WinLabel
        Me.SuspendLayout()
        '
        'listViewFases
        '
        Me.listViewFases.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.listViewFases.AllowColumnReorder = True
        Me.listViewFases.BackColor = System.Drawing.Color.White
        Me.listViewFases.Cursor = System.Windows.Forms.Cursors.Hand
        Me.listViewFases.FullRowSelect = True
        Me.listViewFases.HoverSelection = True
        Me.listViewFases.Location = New System.Drawing.Point(24, 56)
        Me.listViewFases.Name = "listViewFases"
        Me.listViewFases.ResourceKeyForToolTip = Nothing
        Me.listViewFases.ShowHandCursor = True
        Me.listViewFases.Size = New System.Drawing.Size(736, 224)
        Me.listViewFases.TabIndex = 1
        Me.listViewFases.View = System.Windows.Forms.View.Details
        '
        'labelFases
        '
        Me.labelFases.AllowChangeColor = False
        Me.labelFases.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFases.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFases.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelFases.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFases.Location = New System.Drawing.Point(24, 32)
        Me.labelFases.Multiline = True
        Me.labelFases.Name = "labelFases"
        Me.labelFases.ReadOnly = True
        Me.labelFases.ResourceKeyForTooltip = Nothing
        Me.labelFases.Size = New System.Drawing.Size(192, 23)
        Me.labelFases.TabIndex = 6
        Me.labelFases.TabStop = False
        Me.labelFases.Text = "Fases Estudio seguridad y Salud"
        '
        'labelCarpeta
        '
        Me.labelCarpeta.AllowChangeColor = False
        Me.labelCarpeta.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelCarpeta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCarpeta.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelCarpeta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCarpeta.Location = New System.Drawing.Point(256, 8)
        Me.labelCarpeta.Multiline = True
        Me.labelCarpeta.Name = "labelCarpeta"
        Me.labelCarpeta.ReadOnly = True
        Me.labelCarpeta.ResourceKeyForTooltip = Nothing
        Me.labelCarpeta.Size = New System.Drawing.Size(64, 23)
        Me.labelCarpeta.TabIndex = 4
        Me.labelCarpeta.TabStop = False
        Me.labelCarpeta.Text = "Carpeta:"
        Me.labelCarpeta.Visible = False
        '
        'labelExpediente
        '
        Me.labelExpediente.AllowChangeColor = False
        Me.labelExpediente.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelExpediente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelExpediente.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelExpediente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelExpediente.Location = New System.Drawing.Point(24, 8)
        Me.labelExpediente.Multiline = True
        Me.labelExpediente.Name = "labelExpediente"
        Me.labelExpediente.ReadOnly = True
        Me.labelExpediente.ResourceKeyForTooltip = Nothing
        Me.labelExpediente.Size = New System.Drawing.Size(80, 23)
        Me.labelExpediente.TabIndex = 2
        Me.labelExpediente.TabStop = False
        Me.labelExpediente.Text = "Expediente:"
        Me.labelExpediente.Visible = False
        '
        'labelNombreCarpeta
        '
        Me.labelNombreCarpeta.AllowChangeColor = False
        Me.labelNombreCarpeta.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelNombreCarpeta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNombreCarpeta.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelNombreCarpeta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelNombreCarpeta.Location = New System.Drawing.Point(320, 8)
        Me.labelNombreCarpeta.Multiline = True
        Me.labelNombreCarpeta.Name = "labelNombreCarpeta"
        Me.labelNombreCarpeta.ReadOnly = True
        Me.labelNombreCarpeta.ResourceKeyForTooltip = Nothing
        Me.labelNombreCarpeta.Size = New System.Drawing.Size(416, 23)
        Me.labelNombreCarpeta.TabIndex = 5
        Me.labelNombreCarpeta.TabStop = False
        Me.labelNombreCarpeta.Text = ""
        Me.labelNombreCarpeta.Visible = False
        '
        'labelCodigoExpediente
        '
        Me.labelCodigoExpediente.AllowChangeColor = False
        Me.labelCodigoExpediente.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelCodigoExpediente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCodigoExpediente.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelCodigoExpediente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCodigoExpediente.Location = New System.Drawing.Point(112, 8)
        Me.labelCodigoExpediente.Multiline = True
        Me.labelCodigoExpediente.Name = "labelCodigoExpediente"
        Me.labelCodigoExpediente.ReadOnly = True
        Me.labelCodigoExpediente.ResourceKeyForTooltip = Nothing
        Me.labelCodigoExpediente.Size = New System.Drawing.Size(100, 20)
        Me.labelCodigoExpediente.TabIndex = 3
        Me.labelCodigoExpediente.TabStop = False
        Me.labelCodigoExpediente.Text = ""
        Me.labelCodigoExpediente.Visible = False

        '
        'FormFasesESS
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(792, 318)
        Me.Controls.Add(Me.labelFases)

        Me.Controls.Add(Me.labelNombreCarpeta)
        Me.Controls.Add(Me.labelCarpeta)
        Me.Controls.Add(Me.labelCodigoExpediente)
        Me.Controls.Add(Me.labelExpediente)
        Me.Controls.Add(Me.listViewFases)
        Me.Name = "FormFasesESS"
        Me.Controls.SetChildIndex(Me.listViewFases, 0)
        Me.Controls.SetChildIndex(Me.labelExpediente, 0)
        Me.Controls.SetChildIndex(Me.labelCodigoExpediente, 0)

        Me.Controls.SetChildIndex(Me.labelCarpeta, 0)
        Me.Controls.SetChildIndex(Me.labelNombreCarpeta, 0)
        Me.Controls.SetChildIndex(Me.labelFases, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
