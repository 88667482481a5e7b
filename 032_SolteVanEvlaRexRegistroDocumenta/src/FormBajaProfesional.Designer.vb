Imports Gui.FormsC
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormBajaProfesional
    Inherits Gui.Forms.WinForm

    'Descripción: Libera los recursos utilizados por el formulario
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents listViewProfesionales As Gui.Forms.WinListView
    Friend WithEvents labelSeleccioneProfesional As Gui.Forms.WinLabel
    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents buttonAceptar As Gui.Forms.WinButton
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents WinCheckBoxPasarAlHistorico As Gui.Forms.WinCheckBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.listViewProfesionales = New Gui.Forms.WinListView()
        Me.labelSeleccioneProfesional = New Gui.Forms.WinLabel()
        Me.WinRoundPanel1 = New PanelRedondo()
        Me.buttonCancelar = New Gui.Forms.WinButton()
        Me.buttonAceptar = New Gui.Forms.WinButton()
        Me.WinCheckBoxPasarAlHistorico = New Gui.Forms.WinCheckBox()
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'listViewProfesionales
        '
        Me.listViewProfesionales.AllowColumnReorder = True
        Me.listViewProfesionales.BackColor = System.Drawing.Color.White
        Me.listViewProfesionales.FullRowSelect = True
        Me.listViewProfesionales.Location = New System.Drawing.Point(8, 40)
        Me.listViewProfesionales.Name = "listViewProfesionales"
        Me.listViewProfesionales.ResourceKeyForToolTip = Nothing
        Me.listViewProfesionales.ShowHandCursor = False
        Me.listViewProfesionales.Size = New System.Drawing.Size(624, 235)
        Me.listViewProfesionales.TabIndex = 1
        Me.listViewProfesionales.UseCompatibleStateImageBehavior = False
        Me.listViewProfesionales.View = System.Windows.Forms.View.Details
        '
        'labelSeleccioneProfesional
        '
        Me.labelSeleccioneProfesional.AllowChangeColor = False
        Me.labelSeleccioneProfesional.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelSeleccioneProfesional.BackColor = System.Drawing.SystemColors.Window
        Me.labelSeleccioneProfesional.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelSeleccioneProfesional.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelSeleccioneProfesional.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelSeleccioneProfesional.Location = New System.Drawing.Point(8, 8)
        Me.labelSeleccioneProfesional.Multiline = True
        Me.labelSeleccioneProfesional.Name = "labelSeleccioneProfesional"
        Me.labelSeleccioneProfesional.ReadOnly = True
        Me.labelSeleccioneProfesional.ResourceKeyForTooltip = Nothing
        Me.labelSeleccioneProfesional.Size = New System.Drawing.Size(592, 20)
        Me.labelSeleccioneProfesional.TabIndex = 3
        Me.labelSeleccioneProfesional.TabStop = False
        Me.labelSeleccioneProfesional.Text = "Seleccione el Profesional al que quiere dar de baja"
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.buttonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.buttonAceptar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(458, 281)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(170, 38)
        Me.WinRoundPanel1.TabIndex = 4
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(88, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(75, 22)
        Me.buttonCancelar.TabIndex = 1
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonAceptar
        '
        Me.buttonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAceptar.Location = New System.Drawing.Point(8, 8)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.ResourceKeyForBgImage = Nothing
        Me.buttonAceptar.ResourceKeyForTooltip = Nothing
        Me.buttonAceptar.Size = New System.Drawing.Size(75, 22)
        Me.buttonAceptar.TabIndex = 0
        Me.buttonAceptar.Text = "Aceptar"
        '
        'WinCheckBoxPasarAlHistorico
        '
        Me.WinCheckBoxPasarAlHistorico.Checked = True
        Me.WinCheckBoxPasarAlHistorico.CheckState = System.Windows.Forms.CheckState.Checked
        Me.WinCheckBoxPasarAlHistorico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinCheckBoxPasarAlHistorico.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinCheckBoxPasarAlHistorico.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.WinCheckBoxPasarAlHistorico.Location = New System.Drawing.Point(19, 291)
        Me.WinCheckBoxPasarAlHistorico.Name = "WinCheckBoxPasarAlHistorico"
        Me.WinCheckBoxPasarAlHistorico.ResourceKeyForTooltip = Nothing
        Me.WinCheckBoxPasarAlHistorico.Size = New System.Drawing.Size(128, 16)
        Me.WinCheckBoxPasarAlHistorico.TabIndex = 30
        Me.WinCheckBoxPasarAlHistorico.Text = "Pasar al histórico"
        Me.WinCheckBoxPasarAlHistorico.Visible = False
        '
        'FormBajaProfesional
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(640, 325)
        Me.Controls.Add(Me.WinCheckBoxPasarAlHistorico)
        Me.Controls.Add(Me.labelSeleccioneProfesional)
        Me.Controls.Add(Me.listViewProfesionales)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormBajaProfesional"
        Me.Text = "FormBajaProfesional"
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.listViewProfesionales, 0)
        Me.Controls.SetChildIndex(Me.labelSeleccioneProfesional, 0)
        Me.Controls.SetChildIndex(Me.WinCheckBoxPasarAlHistorico, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
