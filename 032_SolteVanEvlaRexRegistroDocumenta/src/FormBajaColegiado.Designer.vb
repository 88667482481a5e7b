Imports Generic
Imports Generic.Log
Imports Generic.Resources
Imports Generic.Security
Imports Gui
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.EvlaRex.Entidades

Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Seguridad

Partial Public Class FormBajaColegiado

#Region " Windows Form Designer generated code "

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Friend WithEvents listViewColegiados As Forms.WinListView
    Friend WithEvents labelSeleccioneColegiado As Forms.WinLabel
    Friend WithEvents labelTipoBaja As Forms.WinLabel
    Friend WithEvents comboTipoBaja As Forms.WinComboBox
    Friend WithEvents panelBotones As PanelRedondo
    Friend WithEvents buttonAceptar As Forms.WinButton
    Friend WithEvents buttonCancelar As Forms.WinButton
    Friend WithEvents WinCheckBoxPasarAlHistorico As Forms.WinCheckBox
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormBajaColegiado))
        Me.listViewColegiados = New Gui.Forms.WinListView
        Me.labelSeleccioneColegiado = New Gui.Forms.WinLabel
        Me.labelTipoBaja = New Gui.Forms.WinLabel
        Me.comboTipoBaja = New Gui.Forms.WinComboBox
        Me.panelBotones = New PanelRedondo
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.WinCheckBoxPasarAlHistorico = New Gui.Forms.WinCheckBox
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'listViewColegiados
        '
        Me.listViewColegiados.AllowColumnReorder = True
        Me.listViewColegiados.BackColor = System.Drawing.Color.White
        Me.listViewColegiados.FullRowSelect = True
        Me.listViewColegiados.HideSelection = False
        Me.listViewColegiados.Location = New Point(8, 40)
        Me.listViewColegiados.Name = "listViewColegiados"
        Me.listViewColegiados.ResourceKeyForToolTip = Nothing
        Me.listViewColegiados.ShowHandCursor = False
        Me.listViewColegiados.Size = New Size(662, 242)
        Me.listViewColegiados.TabIndex = 1
        Me.listViewColegiados.UseCompatibleStateImageBehavior = False
        Me.listViewColegiados.View = System.Windows.Forms.View.Details
        '
        'labelSeleccioneColegiado
        '
        Me.labelSeleccioneColegiado.AllowChangeColor = False
        Me.labelSeleccioneColegiado.BackColor = System.Drawing.SystemColors.Window
        Me.labelSeleccioneColegiado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelSeleccioneColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelSeleccioneColegiado.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelSeleccioneColegiado.Location = New Point(8, 8)
        Me.labelSeleccioneColegiado.Multiline = True
        Me.labelSeleccioneColegiado.Name = "labelSeleccioneColegiado"
        Me.labelSeleccioneColegiado.ReadOnly = True
        Me.labelSeleccioneColegiado.ResourceKeyForTooltip = Nothing
        Me.labelSeleccioneColegiado.Size = New Size(552, 20)
        Me.labelSeleccioneColegiado.TabIndex = 2
        Me.labelSeleccioneColegiado.TabStop = False
        Me.labelSeleccioneColegiado.Text = "Seleccione el Arquitecto al que quiere dar de baja"
        '
        'labelTipoBaja
        '
        Me.labelTipoBaja.AllowChangeColor = False
        Me.labelTipoBaja.BackColor = System.Drawing.SystemColors.Window
        Me.labelTipoBaja.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipoBaja.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTipoBaja.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelTipoBaja.Location = New Point(136, 300)
        Me.labelTipoBaja.Multiline = True
        Me.labelTipoBaja.Name = "labelTipoBaja"
        Me.labelTipoBaja.ReadOnly = True
        Me.labelTipoBaja.ResourceKeyForTooltip = Nothing
        Me.labelTipoBaja.Size = New Size(112, 16)
        Me.labelTipoBaja.TabIndex = 3
        Me.labelTipoBaja.TabStop = False
        Me.labelTipoBaja.Text = "Tipo de Baja"
        Me.labelTipoBaja.Visible = False
        '
        'comboTipoBaja
        '
        Me.comboTipoBaja.AllowChangeColor = False
        Me.comboTipoBaja.AutoComplete = False
        Me.comboTipoBaja.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboTipoBaja.DisplayMember = Nothing
        Me.comboTipoBaja.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTipoBaja.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTipoBaja.Location = New Point(225, 296)
        Me.comboTipoBaja.Name = "comboTipoBaja"
        Me.comboTipoBaja.ResourceKeyForTooltip = Nothing
        Me.comboTipoBaja.Size = New Size(248, 24)
        Me.comboTipoBaja.TabIndex = 4
        Me.comboTipoBaja.TextoPrimerElemento = ""
        Me.comboTipoBaja.ValueMember = Nothing
        Me.comboTipoBaja.Visible = False
        '
        'panelBotones
        '
        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Controls.Add(Me.buttonAceptar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New Point(490, 292)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New Size(170, 38)
        Me.panelBotones.TabIndex = 5
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New Point(88, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New Size(75, 22)
        Me.buttonCancelar.TabIndex = 1
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonAceptar
        '
        Me.buttonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAceptar.Location = New Point(8, 8)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.ResourceKeyForBgImage = Nothing
        Me.buttonAceptar.ResourceKeyForTooltip = Nothing
        Me.buttonAceptar.Size = New Size(74, 22)
        Me.buttonAceptar.TabIndex = 0
        Me.buttonAceptar.Text = "Aceptar"
        '
        'WinCheckBoxPasarAlHistorico
        '
        Me.WinCheckBoxPasarAlHistorico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinCheckBoxPasarAlHistorico.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinCheckBoxPasarAlHistorico.Location = New Point(12, 300)
        Me.WinCheckBoxPasarAlHistorico.Name = "WinCheckBoxPasarAlHistorico"
        Me.WinCheckBoxPasarAlHistorico.ResourceKeyForTooltip = Nothing
        Me.WinCheckBoxPasarAlHistorico.Size = New Size(128, 16)
        Me.WinCheckBoxPasarAlHistorico.TabIndex = 29
        Me.WinCheckBoxPasarAlHistorico.Text = "Pasar al histórico"
        Me.WinCheckBoxPasarAlHistorico.Visible = False
        '
        'FormBajaColegiado
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(681, 341)
        Me.Controls.Add(Me.WinCheckBoxPasarAlHistorico)
        Me.Controls.Add(Me.comboTipoBaja)
        Me.Controls.Add(Me.labelTipoBaja)
        Me.Controls.Add(Me.labelSeleccioneColegiado)
        Me.Controls.Add(Me.listViewColegiados)
        Me.Controls.Add(Me.panelBotones)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(424, 304)
        Me.Name = "FormBajaColegiado"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FormBajaColegiado"
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.listViewColegiados, 0)
        Me.Controls.SetChildIndex(Me.labelSeleccioneColegiado, 0)
        Me.Controls.SetChildIndex(Me.labelTipoBaja, 0)
        Me.Controls.SetChildIndex(Me.comboTipoBaja, 0)
        Me.Controls.SetChildIndex(Me.WinCheckBoxPasarAlHistorico, 0)
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
