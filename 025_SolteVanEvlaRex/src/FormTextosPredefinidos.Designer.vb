Partial Public Class FormTextosPredefinidos
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents WinLabelTiposTextos As Gui.Forms.WinLabel
    Friend WithEvents WinComboBoxTipos As Gui.Forms.WinComboBox
    Friend WithEvents WinListViewTextos As Gui.Forms.WinListView

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WinLabelTiposTextos = New Gui.Forms.WinLabel
        Me.WinComboBoxTipos = New Gui.Forms.WinComboBox
        Me.WinListViewTextos = New Gui.Forms.WinListView
        Me.SuspendLayout()
        '
        'WinLabelTiposTextos
        '
        Me.WinLabelTiposTextos.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.WinLabelTiposTextos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTiposTextos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelTiposTextos.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelTiposTextos.Location = New System.Drawing.Point(8, 16)
        Me.WinLabelTiposTextos.Multiline = True
        Me.WinLabelTiposTextos.Name = "WinLabelTiposTextos"
        Me.WinLabelTiposTextos.ReadOnly = True
        Me.WinLabelTiposTextos.ResourceKeyForTooltip = Nothing
        Me.WinLabelTiposTextos.Size = New System.Drawing.Size(107, 19)
        Me.WinLabelTiposTextos.TabIndex = 4
        Me.WinLabelTiposTextos.TabStop = False
        Me.WinLabelTiposTextos.Text = "Tipos:"
        '
        'WinComboBoxTipos
        '
        Me.WinComboBoxTipos.AutoComplete = False
        Me.WinComboBoxTipos.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.WinComboBoxTipos.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinComboBoxTipos.DisplayMember = Nothing
        Me.WinComboBoxTipos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxTipos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxTipos.Location = New System.Drawing.Point(126, 12)
        Me.WinComboBoxTipos.Name = "WinComboBoxTipos"
        Me.WinComboBoxTipos.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxTipos.Size = New System.Drawing.Size(152, 24)
        Me.WinComboBoxTipos.TabIndex = 5
        Me.WinComboBoxTipos.ValueMember = Nothing
        '
        'WinListViewTextos
        '
        Me.WinListViewTextos.AllowColumnReorder = True
        Me.WinListViewTextos.FullRowSelect = True
        Me.WinListViewTextos.HideSelection = False
        Me.WinListViewTextos.Location = New System.Drawing.Point(15, 45)
        Me.WinListViewTextos.Name = "WinListViewTextos"
        Me.WinListViewTextos.ResourceKeyForToolTip = Nothing
        Me.WinListViewTextos.ShowHandCursor = False
        Me.WinListViewTextos.Size = New System.Drawing.Size(710, 260)
        Me.WinListViewTextos.TabIndex = 6
        Me.WinListViewTextos.View = System.Windows.Forms.View.Details
        '
        'FormTextosPredefinidos
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(769, 358)
        Me.Controls.Add(Me.WinListViewTextos)
        Me.Controls.Add(Me.WinComboBoxTipos)
        Me.Controls.Add(Me.WinLabelTiposTextos)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FormTextosPredefinidos"
        Me.Text = "FormTextosPredefinidos"
        Me.Controls.SetChildIndex(Me.WinLabelTiposTextos, 0)
        Me.Controls.SetChildIndex(Me.WinComboBoxTipos, 0)
        Me.Controls.SetChildIndex(Me.WinListViewTextos, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
