Imports Gui.Forms

Partial Class FormBajaEncargante
    Inherits WinForm

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub 'Dispose

    Friend WithEvents listViewEncargantes As WinListView
    Friend WithEvents labelSeleccioneEncargante As Gui.Forms.WinLabel
    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents buttonAceptar As Gui.Forms.WinButton
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents WinCheckBoxPasarAlHistorico As Gui.Forms.WinCheckBox
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.listViewEncargantes = New Gui.Forms.WinListView()
        Me.labelSeleccioneEncargante = New Gui.Forms.WinLabel()
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo()
        Me.buttonCancelar = New Gui.Forms.WinButton()
        Me.buttonAceptar = New Gui.Forms.WinButton()
        Me.WinCheckBoxPasarAlHistorico = New Gui.Forms.WinCheckBox()
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'listViewEncargantes
        '
        Me.listViewEncargantes.AllowColumnReorder = True
        Me.listViewEncargantes.BackColor = System.Drawing.Color.White
        Me.listViewEncargantes.FullRowSelect = True
        Me.listViewEncargantes.Location = New System.Drawing.Point(8, 40)
        Me.listViewEncargantes.Name = "listViewEncargantes"
        Me.listViewEncargantes.ResourceKeyForToolTip = Nothing
        Me.listViewEncargantes.ShowHandCursor = False
        Me.listViewEncargantes.Size = New System.Drawing.Size(598, 232)
        Me.listViewEncargantes.TabIndex = 1
        Me.listViewEncargantes.UseCompatibleStateImageBehavior = False
        Me.listViewEncargantes.View = System.Windows.Forms.View.Details
        '
        'labelSeleccioneEncargante
        '
        Me.labelSeleccioneEncargante.AllowChangeColor = False
        Me.labelSeleccioneEncargante.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelSeleccioneEncargante.BackColor = System.Drawing.SystemColors.Window
        Me.labelSeleccioneEncargante.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelSeleccioneEncargante.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelSeleccioneEncargante.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelSeleccioneEncargante.Location = New System.Drawing.Point(8, 8)
        Me.labelSeleccioneEncargante.Multiline = True
        Me.labelSeleccioneEncargante.Name = "labelSeleccioneEncargante"
        Me.labelSeleccioneEncargante.ReadOnly = True
        Me.labelSeleccioneEncargante.ResourceKeyForTooltip = Nothing
        Me.labelSeleccioneEncargante.Size = New System.Drawing.Size(568, 20)
        Me.labelSeleccioneEncargante.TabIndex = 3
        Me.labelSeleccioneEncargante.TabStop = False
        Me.labelSeleccioneEncargante.Text = "Seleccione el Encargante al que quiere dar de baja"
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.buttonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.buttonAceptar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(425, 282)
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
        Me.WinCheckBoxPasarAlHistorico.Location = New System.Drawing.Point(12, 292)
        Me.WinCheckBoxPasarAlHistorico.Name = "WinCheckBoxPasarAlHistorico"
        Me.WinCheckBoxPasarAlHistorico.ResourceKeyForTooltip = Nothing
        Me.WinCheckBoxPasarAlHistorico.Size = New System.Drawing.Size(128, 16)
        Me.WinCheckBoxPasarAlHistorico.TabIndex = 30
        Me.WinCheckBoxPasarAlHistorico.Text = "Pasar al histórico"
        '
        'FormBajaEncargante
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(616, 326)
        Me.Controls.Add(Me.WinCheckBoxPasarAlHistorico)
        Me.Controls.Add(Me.labelSeleccioneEncargante)
        Me.Controls.Add(Me.listViewEncargantes)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormBajaEncargante"
        Me.Text = "FormBajaEncargante"
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.listViewEncargantes, 0)
        Me.Controls.SetChildIndex(Me.labelSeleccioneEncargante, 0)
        Me.Controls.SetChildIndex(Me.WinCheckBoxPasarAlHistorico, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
