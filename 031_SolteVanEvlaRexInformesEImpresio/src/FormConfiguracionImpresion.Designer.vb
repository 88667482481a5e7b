Partial Class FormConfiguracionImpresion

#Region "Dispose"
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not ((components Is Nothing)) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region


#Region " Windows Form Designer generated code "
    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents labelNumPorPag As Gui.Forms.WinLabel
    Friend WithEvents comboConfiguraciones As Gui.Forms.WinComboBox
    Friend WithEvents NUpDownNumeroTotalPegatinas As Gui.Forms.WinNumericUpDown
    Friend WithEvents labelConfiguraciones As Gui.Forms.WinLabel
    Friend WithEvents panelColocaciones As Gui.Forms.WinPanel
    Friend WithEvents labelDespHorizontal As Gui.Forms.WinLabel
    Friend WithEvents labelDespVertical As Gui.Forms.WinLabel
    Friend WithEvents labelTamHorizontal As Gui.Forms.WinLabel
    Friend WithEvents labelTamVertical As Gui.Forms.WinLabel
    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents labelPor As Gui.Forms.WinLabel
    Friend WithEvents groupColocacion As Gui.Forms.WinGroupBox
    Friend WithEvents NUpDownXPegPorPag As Gui.Forms.WinNumericUpDown
    Friend WithEvents NUpDownYPegPorPag As Gui.Forms.WinNumericUpDown
    Friend WithEvents NUpDownTamanhoV As Gui.Forms.WinNumericUpDown
    Friend WithEvents NUpDownTamanhoH As Gui.Forms.WinNumericUpDown
    Friend WithEvents NUpDownDesplazamientoV As Gui.Forms.WinNumericUpDown
    Friend WithEvents NUpDownDesplazamientoH As Gui.Forms.WinNumericUpDown
    Friend WithEvents labelTipoLetra As Gui.Forms.WinLabel
    Friend WithEvents comboTipoLetra As Gui.Forms.WinComboBox
    Friend WithEvents NupDownTamLetra As Gui.Forms.WinNumericUpDown
    Friend WithEvents labelTamañoLetra As Gui.Forms.WinLabel
    Friend WithEvents groupFuentes As Gui.Forms.WinGroupBox
    Friend WithEvents groupVisualizacion As Gui.Forms.WinGroupBox
    Friend WithEvents btSalir As Gui.Forms.WinButton
    Friend WithEvents btGuardarConfiguracion As Gui.Forms.WinButton
    Friend WithEvents comboTipoPapel As Gui.Forms.WinComboBox
    Friend WithEvents panelFuentes As Gui.Forms.WinPanel
    Friend WithEvents radioOrientacionV As Gui.Forms.WinRadioButton
    Friend WithEvents radioOrientacionH As Gui.Forms.WinRadioButton
    Friend WithEvents labelNTotal As Gui.Forms.WinLabel
    Friend WithEvents labelTipoPapel As Gui.Forms.WinLabel
    Friend WithEvents labelmm3 As Gui.Forms.WinLabel
    Friend WithEvents labelmm2 As Gui.Forms.WinLabel
    Friend WithEvents labelmm1 As Gui.Forms.WinLabel
    Friend WithEvents labelmm As Gui.Forms.WinLabel
    Friend WithEvents labelMargenIzquierdo As Gui.Forms.WinLabel
    Friend WithEvents labelMargenSuperior As Gui.Forms.WinLabel
    Friend WithEvents NumUpDownMargenIzquierdo As Gui.Forms.WinNumericUpDown
    Friend WithEvents NumUpDownMargenSupeior As Gui.Forms.WinNumericUpDown
    Friend WithEvents Labelmm4 As Gui.Forms.WinLabel
    Friend WithEvents labelmm5 As Gui.Forms.WinLabel

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.labelNumPorPag = New Gui.Forms.WinLabel
        Me.NUpDownXPegPorPag = New Gui.Forms.WinNumericUpDown
        Me.comboConfiguraciones = New Gui.Forms.WinComboBox
        Me.NUpDownNumeroTotalPegatinas = New Gui.Forms.WinNumericUpDown
        Me.labelNTotal = New Gui.Forms.WinLabel
        Me.labelConfiguraciones = New Gui.Forms.WinLabel
        Me.groupColocacion = New Gui.Forms.WinGroupBox
        Me.Labelmm4 = New Gui.Forms.WinLabel
        Me.labelmm5 = New Gui.Forms.WinLabel
        Me.labelmm3 = New Gui.Forms.WinLabel
        Me.labelmm2 = New Gui.Forms.WinLabel
        Me.labelmm1 = New Gui.Forms.WinLabel
        Me.labelmm = New Gui.Forms.WinLabel
        Me.NUpDownTamanhoV = New Gui.Forms.WinNumericUpDown
        Me.NUpDownTamanhoH = New Gui.Forms.WinNumericUpDown
        Me.NUpDownDesplazamientoV = New Gui.Forms.WinNumericUpDown
        Me.NUpDownDesplazamientoH = New Gui.Forms.WinNumericUpDown
        Me.labelTamVertical = New Gui.Forms.WinLabel
        Me.labelTamHorizontal = New Gui.Forms.WinLabel
        Me.labelDespVertical = New Gui.Forms.WinLabel
        Me.labelDespHorizontal = New Gui.Forms.WinLabel
        Me.groupFuentes = New Gui.Forms.WinGroupBox
        Me.NupDownTamLetra = New Gui.Forms.WinNumericUpDown
        Me.labelTipoLetra = New Gui.Forms.WinLabel
        Me.labelTamañoLetra = New Gui.Forms.WinLabel
        Me.comboTipoLetra = New Gui.Forms.WinComboBox
        Me.panelFuentes = New Gui.Forms.WinPanel
        Me.groupVisualizacion = New Gui.Forms.WinGroupBox
        Me.radioOrientacionV = New Gui.Forms.WinRadioButton
        Me.radioOrientacionH = New Gui.Forms.WinRadioButton
        Me.panelColocaciones = New Gui.Forms.WinPanel
        Me.labelTipoPapel = New Gui.Forms.WinLabel
        Me.comboTipoPapel = New Gui.Forms.WinComboBox
        Me.labelPor = New Gui.Forms.WinLabel
        Me.NUpDownYPegPorPag = New Gui.Forms.WinNumericUpDown
        Me.NumUpDownMargenIzquierdo = New Gui.Forms.WinNumericUpDown
        Me.NumUpDownMargenSupeior = New Gui.Forms.WinNumericUpDown
        Me.labelMargenIzquierdo = New Gui.Forms.WinLabel
        Me.labelMargenSuperior = New Gui.Forms.WinLabel
        Me.WinRoundPanel1 = New PanelRedondo
        Me.btGuardarConfiguracion = New Gui.Forms.WinButton
        Me.btSalir = New Gui.Forms.WinButton
        CType(Me.NUpDownXPegPorPag, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUpDownNumeroTotalPegatinas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupColocacion.SuspendLayout()
        CType(Me.NUpDownTamanhoV, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUpDownTamanhoH, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUpDownDesplazamientoV, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUpDownDesplazamientoH, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupFuentes.SuspendLayout()
        CType(Me.NupDownTamLetra, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupVisualizacion.SuspendLayout()
        CType(Me.NUpDownYPegPorPag, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumUpDownMargenIzquierdo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumUpDownMargenSupeior, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'labelNumPorPag
        '
        Me.labelNumPorPag.BackColor = System.Drawing.Color.FromArgb(CType(227, Byte), CType(227, Byte), CType(227, Byte))
        Me.labelNumPorPag.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNumPorPag.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelNumPorPag.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelNumPorPag.Location = New System.Drawing.Point(24, 48)
        Me.labelNumPorPag.Multiline = True
        Me.labelNumPorPag.Name = "labelNumPorPag"
        Me.labelNumPorPag.ReadOnly = True
        Me.labelNumPorPag.ResourceKeyForTooltip = Nothing
        Me.labelNumPorPag.Size = New System.Drawing.Size(152, 20)
        Me.labelNumPorPag.TabIndex = 9
        Me.labelNumPorPag.TabStop = False
        Me.labelNumPorPag.Text = "Numero de Pegatinas"
        '
        'NUpDownXPegPorPag
        '
        Me.NUpDownXPegPorPag.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.NUpDownXPegPorPag.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.NUpDownXPegPorPag.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.NUpDownXPegPorPag.Location = New System.Drawing.Point(192, 48)
        Me.NUpDownXPegPorPag.Name = "NUpDownXPegPorPag"
        Me.NUpDownXPegPorPag.ResourceKeyForTooltip = Nothing
        Me.NUpDownXPegPorPag.Size = New System.Drawing.Size(48, 24)
        Me.NUpDownXPegPorPag.TabIndex = 9
        '
        'comboConfiguraciones
        '
        Me.comboConfiguraciones.AutoComplete = False
        Me.comboConfiguraciones.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.comboConfiguraciones.CurrentEditionMode = Gui.EditionModes.None
        Me.comboConfiguraciones.DisplayMember = Nothing
        Me.comboConfiguraciones.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboConfiguraciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboConfiguraciones.Location = New System.Drawing.Point(280, 16)
        Me.comboConfiguraciones.Name = "comboConfiguraciones"
        Me.comboConfiguraciones.ResourceKeyForTooltip = Nothing
        Me.comboConfiguraciones.Size = New System.Drawing.Size(432, 24)
        Me.comboConfiguraciones.TabIndex = 0
        Me.comboConfiguraciones.ValueMember = Nothing
        '
        'NUpDownNumeroTotalPegatinas
        '
        Me.NUpDownNumeroTotalPegatinas.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.NUpDownNumeroTotalPegatinas.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.NUpDownNumeroTotalPegatinas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.NUpDownNumeroTotalPegatinas.Location = New System.Drawing.Point(280, 48)
        Me.NUpDownNumeroTotalPegatinas.Maximum = New Decimal(New Integer() {4000, 0, 0, 0})
        Me.NUpDownNumeroTotalPegatinas.Name = "NUpDownNumeroTotalPegatinas"
        Me.NUpDownNumeroTotalPegatinas.ResourceKeyForTooltip = Nothing
        Me.NUpDownNumeroTotalPegatinas.Size = New System.Drawing.Size(72, 24)
        Me.NUpDownNumeroTotalPegatinas.TabIndex = 1
        '
        'labelNTotal
        '
        Me.labelNTotal.BackColor = System.Drawing.Color.FromArgb(CType(227, Byte), CType(227, Byte), CType(227, Byte))
        Me.labelNTotal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNTotal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelNTotal.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelNTotal.Location = New System.Drawing.Point(32, 48)
        Me.labelNTotal.Multiline = True
        Me.labelNTotal.Name = "labelNTotal"
        Me.labelNTotal.ReadOnly = True
        Me.labelNTotal.ResourceKeyForTooltip = Nothing
        Me.labelNTotal.Size = New System.Drawing.Size(224, 20)
        Me.labelNTotal.TabIndex = 1
        Me.labelNTotal.TabStop = False
        Me.labelNTotal.Text = "Número total de pegatinas a imprimir"
        '
        'labelConfiguraciones
        '
        Me.labelConfiguraciones.BackColor = System.Drawing.Color.FromArgb(CType(227, Byte), CType(227, Byte), CType(227, Byte))
        Me.labelConfiguraciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelConfiguraciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelConfiguraciones.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelConfiguraciones.Location = New System.Drawing.Point(32, 16)
        Me.labelConfiguraciones.Multiline = True
        Me.labelConfiguraciones.Name = "labelConfiguraciones"
        Me.labelConfiguraciones.ReadOnly = True
        Me.labelConfiguraciones.ResourceKeyForTooltip = Nothing
        Me.labelConfiguraciones.Size = New System.Drawing.Size(200, 20)
        Me.labelConfiguraciones.TabIndex = 0
        Me.labelConfiguraciones.TabStop = False
        Me.labelConfiguraciones.Text = "Configuraciones Predefinidas"
        '
        'groupColocacion
        '
        Me.groupColocacion.Controls.Add(Me.Labelmm4)
        Me.groupColocacion.Controls.Add(Me.labelmm5)
        Me.groupColocacion.Controls.Add(Me.labelmm3)
        Me.groupColocacion.Controls.Add(Me.labelmm2)
        Me.groupColocacion.Controls.Add(Me.labelmm1)
        Me.groupColocacion.Controls.Add(Me.labelmm)
        Me.groupColocacion.Controls.Add(Me.NUpDownTamanhoV)
        Me.groupColocacion.Controls.Add(Me.NUpDownTamanhoH)
        Me.groupColocacion.Controls.Add(Me.NUpDownDesplazamientoV)
        Me.groupColocacion.Controls.Add(Me.NUpDownDesplazamientoH)
        Me.groupColocacion.Controls.Add(Me.labelTamVertical)
        Me.groupColocacion.Controls.Add(Me.labelTamHorizontal)
        Me.groupColocacion.Controls.Add(Me.labelDespVertical)
        Me.groupColocacion.Controls.Add(Me.labelDespHorizontal)
        Me.groupColocacion.Controls.Add(Me.groupFuentes)
        Me.groupColocacion.Controls.Add(Me.groupVisualizacion)
        Me.groupColocacion.Controls.Add(Me.NumUpDownMargenIzquierdo)
        Me.groupColocacion.Controls.Add(Me.NumUpDownMargenSupeior)
        Me.groupColocacion.Controls.Add(Me.labelMargenIzquierdo)
        Me.groupColocacion.Controls.Add(Me.labelMargenSuperior)
        Me.groupColocacion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupColocacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupColocacion.Location = New System.Drawing.Point(16, 88)
        Me.groupColocacion.Name = "groupColocacion"
        Me.groupColocacion.Size = New System.Drawing.Size(808, 472)
        Me.groupColocacion.TabIndex = 25
        Me.groupColocacion.TabStop = False
        Me.groupColocacion.text = "Configuración actual"
        '
        'Labelmm4
        '
        Me.Labelmm4.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.Labelmm4.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labelmm4.Enabled = False
        Me.Labelmm4.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labelmm4.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.Labelmm4.Location = New System.Drawing.Point(328, 128)
        Me.Labelmm4.Multiline = True
        Me.Labelmm4.Name = "Labelmm4"
        Me.Labelmm4.ReadOnly = True
        Me.Labelmm4.ResourceKeyForTooltip = Nothing
        Me.Labelmm4.Size = New System.Drawing.Size(32, 20)
        Me.Labelmm4.TabIndex = 41
        Me.Labelmm4.TabStop = False
        Me.Labelmm4.Text = "mm"
        '
        'labelmm5
        '
        Me.labelmm5.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelmm5.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelmm5.Enabled = False
        Me.labelmm5.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelmm5.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelmm5.Location = New System.Drawing.Point(328, 152)
        Me.labelmm5.Multiline = True
        Me.labelmm5.Name = "labelmm5"
        Me.labelmm5.ReadOnly = True
        Me.labelmm5.ResourceKeyForTooltip = Nothing
        Me.labelmm5.Size = New System.Drawing.Size(32, 20)
        Me.labelmm5.TabIndex = 40
        Me.labelmm5.TabStop = False
        Me.labelmm5.Text = "mm"
        '
        'labelmm3
        '
        Me.labelmm3.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelmm3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelmm3.Enabled = False
        Me.labelmm3.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelmm3.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelmm3.Location = New System.Drawing.Point(328, 104)
        Me.labelmm3.Multiline = True
        Me.labelmm3.Name = "labelmm3"
        Me.labelmm3.ReadOnly = True
        Me.labelmm3.ResourceKeyForTooltip = Nothing
        Me.labelmm3.Size = New System.Drawing.Size(32, 20)
        Me.labelmm3.TabIndex = 37
        Me.labelmm3.TabStop = False
        Me.labelmm3.Text = "mm"
        '
        'labelmm2
        '
        Me.labelmm2.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelmm2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelmm2.Enabled = False
        Me.labelmm2.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelmm2.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelmm2.Location = New System.Drawing.Point(328, 80)
        Me.labelmm2.Multiline = True
        Me.labelmm2.Name = "labelmm2"
        Me.labelmm2.ReadOnly = True
        Me.labelmm2.ResourceKeyForTooltip = Nothing
        Me.labelmm2.Size = New System.Drawing.Size(32, 20)
        Me.labelmm2.TabIndex = 36
        Me.labelmm2.TabStop = False
        Me.labelmm2.Text = "mm"
        '
        'labelmm1
        '
        Me.labelmm1.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelmm1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelmm1.Enabled = False
        Me.labelmm1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelmm1.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelmm1.Location = New System.Drawing.Point(328, 56)
        Me.labelmm1.Multiline = True
        Me.labelmm1.Name = "labelmm1"
        Me.labelmm1.ReadOnly = True
        Me.labelmm1.ResourceKeyForTooltip = Nothing
        Me.labelmm1.Size = New System.Drawing.Size(32, 20)
        Me.labelmm1.TabIndex = 35
        Me.labelmm1.TabStop = False
        Me.labelmm1.Text = "mm"
        '
        'labelmm
        '
        Me.labelmm.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelmm.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelmm.Enabled = False
        Me.labelmm.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelmm.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelmm.Location = New System.Drawing.Point(328, 32)
        Me.labelmm.Multiline = True
        Me.labelmm.Name = "labelmm"
        Me.labelmm.ReadOnly = True
        Me.labelmm.ResourceKeyForTooltip = Nothing
        Me.labelmm.Size = New System.Drawing.Size(32, 20)
        Me.labelmm.TabIndex = 34
        Me.labelmm.TabStop = False
        Me.labelmm.Text = "mm"
        '
        'NUpDownTamanhoV
        '
        Me.NUpDownTamanhoV.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.NUpDownTamanhoV.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.NUpDownTamanhoV.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.NUpDownTamanhoV.Location = New System.Drawing.Point(256, 96)
        Me.NUpDownTamanhoV.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.NUpDownTamanhoV.Name = "NUpDownTamanhoV"
        Me.NUpDownTamanhoV.ResourceKeyForTooltip = Nothing
        Me.NUpDownTamanhoV.Size = New System.Drawing.Size(72, 24)
        Me.NUpDownTamanhoV.TabIndex = 5
        '
        'NUpDownTamanhoH
        '
        Me.NUpDownTamanhoH.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.NUpDownTamanhoH.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.NUpDownTamanhoH.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.NUpDownTamanhoH.Location = New System.Drawing.Point(256, 72)
        Me.NUpDownTamanhoH.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.NUpDownTamanhoH.Name = "NUpDownTamanhoH"
        Me.NUpDownTamanhoH.ResourceKeyForTooltip = Nothing
        Me.NUpDownTamanhoH.Size = New System.Drawing.Size(72, 24)
        Me.NUpDownTamanhoH.TabIndex = 4
        '
        'NUpDownDesplazamientoV
        '
        Me.NUpDownDesplazamientoV.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.NUpDownDesplazamientoV.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.NUpDownDesplazamientoV.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.NUpDownDesplazamientoV.Location = New System.Drawing.Point(256, 48)
        Me.NUpDownDesplazamientoV.Maximum = New Decimal(New Integer() {400, 0, 0, 0})
        Me.NUpDownDesplazamientoV.Name = "NUpDownDesplazamientoV"
        Me.NUpDownDesplazamientoV.ResourceKeyForTooltip = Nothing
        Me.NUpDownDesplazamientoV.Size = New System.Drawing.Size(72, 24)
        Me.NUpDownDesplazamientoV.TabIndex = 3
        '
        'NUpDownDesplazamientoH
        '
        Me.NUpDownDesplazamientoH.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.NUpDownDesplazamientoH.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.NUpDownDesplazamientoH.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.NUpDownDesplazamientoH.Location = New System.Drawing.Point(256, 24)
        Me.NUpDownDesplazamientoH.Maximum = New Decimal(New Integer() {400, 0, 0, 0})
        Me.NUpDownDesplazamientoH.Name = "NUpDownDesplazamientoH"
        Me.NUpDownDesplazamientoH.ResourceKeyForTooltip = Nothing
        Me.NUpDownDesplazamientoH.Size = New System.Drawing.Size(72, 24)
        Me.NUpDownDesplazamientoH.TabIndex = 2
        '
        'labelTamVertical
        '
        Me.labelTamVertical.BackColor = System.Drawing.Color.FromArgb(CType(227, Byte), CType(227, Byte), CType(227, Byte))
        Me.labelTamVertical.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTamVertical.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTamVertical.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelTamVertical.Location = New System.Drawing.Point(32, 96)
        Me.labelTamVertical.Multiline = True
        Me.labelTamVertical.Name = "labelTamVertical"
        Me.labelTamVertical.ReadOnly = True
        Me.labelTamVertical.ResourceKeyForTooltip = Nothing
        Me.labelTamVertical.Size = New System.Drawing.Size(160, 20)
        Me.labelTamVertical.TabIndex = 5
        Me.labelTamVertical.TabStop = False
        Me.labelTamVertical.Text = "Altura Etiqueta"
        '
        'labelTamHorizontal
        '
        Me.labelTamHorizontal.BackColor = System.Drawing.Color.FromArgb(CType(227, Byte), CType(227, Byte), CType(227, Byte))
        Me.labelTamHorizontal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTamHorizontal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTamHorizontal.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelTamHorizontal.Location = New System.Drawing.Point(32, 72)
        Me.labelTamHorizontal.Multiline = True
        Me.labelTamHorizontal.Name = "labelTamHorizontal"
        Me.labelTamHorizontal.ReadOnly = True
        Me.labelTamHorizontal.ResourceKeyForTooltip = Nothing
        Me.labelTamHorizontal.Size = New System.Drawing.Size(160, 20)
        Me.labelTamHorizontal.TabIndex = 4
        Me.labelTamHorizontal.TabStop = False
        Me.labelTamHorizontal.Text = "Anchura Etiqueta"
        '
        'labelDespVertical
        '
        Me.labelDespVertical.BackColor = System.Drawing.Color.FromArgb(CType(227, Byte), CType(227, Byte), CType(227, Byte))
        Me.labelDespVertical.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDespVertical.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDespVertical.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelDespVertical.Location = New System.Drawing.Point(32, 48)
        Me.labelDespVertical.Multiline = True
        Me.labelDespVertical.Name = "labelDespVertical"
        Me.labelDespVertical.ReadOnly = True
        Me.labelDespVertical.ResourceKeyForTooltip = Nothing
        Me.labelDespVertical.Size = New System.Drawing.Size(160, 20)
        Me.labelDespVertical.TabIndex = 3
        Me.labelDespVertical.TabStop = False
        Me.labelDespVertical.Text = "Desplazamiento Vertical "
        '
        'labelDespHorizontal
        '
        Me.labelDespHorizontal.BackColor = System.Drawing.Color.FromArgb(CType(227, Byte), CType(227, Byte), CType(227, Byte))
        Me.labelDespHorizontal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDespHorizontal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDespHorizontal.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelDespHorizontal.Location = New System.Drawing.Point(32, 24)
        Me.labelDespHorizontal.Multiline = True
        Me.labelDespHorizontal.Name = "labelDespHorizontal"
        Me.labelDespHorizontal.ReadOnly = True
        Me.labelDespHorizontal.ResourceKeyForTooltip = Nothing
        Me.labelDespHorizontal.Size = New System.Drawing.Size(160, 20)
        Me.labelDespHorizontal.TabIndex = 2
        Me.labelDespHorizontal.TabStop = False
        Me.labelDespHorizontal.Text = "Desplazamiento Horizontal"
        '
        'groupFuentes
        '
        Me.groupFuentes.Controls.Add(Me.NupDownTamLetra)
        Me.groupFuentes.Controls.Add(Me.labelTipoLetra)
        Me.groupFuentes.Controls.Add(Me.labelTamañoLetra)
        Me.groupFuentes.Controls.Add(Me.comboTipoLetra)
        Me.groupFuentes.Controls.Add(Me.panelFuentes)
        Me.groupFuentes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupFuentes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupFuentes.Location = New System.Drawing.Point(8, 184)
        Me.groupFuentes.Name = "groupFuentes"
        Me.groupFuentes.Size = New System.Drawing.Size(416, 280)
        Me.groupFuentes.TabIndex = 31
        Me.groupFuentes.TabStop = False
        Me.groupFuentes.text = "Fuentes"
        '
        'NupDownTamLetra
        '
        Me.NupDownTamLetra.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.NupDownTamLetra.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.NupDownTamLetra.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.NupDownTamLetra.Location = New System.Drawing.Point(248, 24)
        Me.NupDownTamLetra.Name = "NupDownTamLetra"
        Me.NupDownTamLetra.ResourceKeyForTooltip = Nothing
        Me.NupDownTamLetra.Size = New System.Drawing.Size(72, 24)
        Me.NupDownTamLetra.TabIndex = 6
        '
        'labelTipoLetra
        '
        Me.labelTipoLetra.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelTipoLetra.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipoLetra.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTipoLetra.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelTipoLetra.Location = New System.Drawing.Point(8, 56)
        Me.labelTipoLetra.Multiline = True
        Me.labelTipoLetra.Name = "labelTipoLetra"
        Me.labelTipoLetra.ReadOnly = True
        Me.labelTipoLetra.ResourceKeyForTooltip = Nothing
        Me.labelTipoLetra.Size = New System.Drawing.Size(88, 20)
        Me.labelTipoLetra.TabIndex = 7
        Me.labelTipoLetra.TabStop = False
        Me.labelTipoLetra.Text = "Tipo de letra"
        '
        'labelTamañoLetra
        '
        Me.labelTamañoLetra.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelTamañoLetra.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTamañoLetra.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTamañoLetra.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelTamañoLetra.Location = New System.Drawing.Point(8, 24)
        Me.labelTamañoLetra.Multiline = True
        Me.labelTamañoLetra.Name = "labelTamañoLetra"
        Me.labelTamañoLetra.ReadOnly = True
        Me.labelTamañoLetra.ResourceKeyForTooltip = Nothing
        Me.labelTamañoLetra.Size = New System.Drawing.Size(216, 20)
        Me.labelTamañoLetra.TabIndex = 6
        Me.labelTamañoLetra.TabStop = False
        Me.labelTamañoLetra.Text = "Tamaño de letra"
        '
        'comboTipoLetra
        '
        Me.comboTipoLetra.AutoComplete = False
        Me.comboTipoLetra.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.comboTipoLetra.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboTipoLetra.DisplayMember = Nothing
        Me.comboTipoLetra.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTipoLetra.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTipoLetra.Location = New System.Drawing.Point(104, 56)
        Me.comboTipoLetra.Name = "comboTipoLetra"
        Me.comboTipoLetra.ResourceKeyForTooltip = Nothing
        Me.comboTipoLetra.Size = New System.Drawing.Size(216, 24)
        Me.comboTipoLetra.TabIndex = 7
        Me.comboTipoLetra.ValueMember = Nothing
        '
        'panelFuentes
        '
        Me.panelFuentes.AutoScroll = True
        Me.panelFuentes.AutoScrollMargin = New System.Drawing.Size(10, 10)
        Me.panelFuentes.AutoScrollMinSize = New System.Drawing.Size(10, 10)
        Me.panelFuentes.BackColor = System.Drawing.Color.White
        Me.panelFuentes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelFuentes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelFuentes.Location = New System.Drawing.Point(8, 88)
        Me.panelFuentes.Name = "panelFuentes"
        Me.panelFuentes.Size = New System.Drawing.Size(400, 176)
        Me.panelFuentes.TabIndex = 1
        '
        'groupVisualizacion
        '
        Me.groupVisualizacion.Controls.Add(Me.radioOrientacionV)
        Me.groupVisualizacion.Controls.Add(Me.radioOrientacionH)
        Me.groupVisualizacion.Controls.Add(Me.panelColocaciones)
        Me.groupVisualizacion.Controls.Add(Me.labelTipoPapel)
        Me.groupVisualizacion.Controls.Add(Me.comboTipoPapel)
        Me.groupVisualizacion.Controls.Add(Me.labelNumPorPag)
        Me.groupVisualizacion.Controls.Add(Me.labelPor)
        Me.groupVisualizacion.Controls.Add(Me.NUpDownXPegPorPag)
        Me.groupVisualizacion.Controls.Add(Me.NUpDownYPegPorPag)
        Me.groupVisualizacion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupVisualizacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupVisualizacion.Location = New System.Drawing.Point(424, 16)
        Me.groupVisualizacion.Name = "groupVisualizacion"
        Me.groupVisualizacion.Size = New System.Drawing.Size(376, 448)
        Me.groupVisualizacion.TabIndex = 32
        Me.groupVisualizacion.TabStop = False
        Me.groupVisualizacion.text = "Visualizacion"
        '
        'radioOrientacionV
        '
        Me.radioOrientacionV.Checked = True
        Me.radioOrientacionV.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioOrientacionV.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioOrientacionV.Location = New System.Drawing.Point(32, 72)
        Me.radioOrientacionV.Name = "radioOrientacionV"
        Me.radioOrientacionV.ResourceKeyForTooltip = Nothing
        Me.radioOrientacionV.Size = New System.Drawing.Size(144, 24)
        Me.radioOrientacionV.TabIndex = 11
        Me.radioOrientacionV.TabStop = True
        Me.radioOrientacionV.Text = "Vertical"
        '
        'radioOrientacionH
        '
        Me.radioOrientacionH.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioOrientacionH.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioOrientacionH.Location = New System.Drawing.Point(224, 72)
        Me.radioOrientacionH.Name = "radioOrientacionH"
        Me.radioOrientacionH.ResourceKeyForTooltip = Nothing
        Me.radioOrientacionH.Size = New System.Drawing.Size(144, 24)
        Me.radioOrientacionH.TabIndex = 12
        Me.radioOrientacionH.Text = "Apaisado"
        '
        'panelColocaciones
        '
        Me.panelColocaciones.BackColor = System.Drawing.Color.White
        Me.panelColocaciones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelColocaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelColocaciones.Location = New System.Drawing.Point(32, 96)
        Me.panelColocaciones.Name = "panelColocaciones"
        Me.panelColocaciones.Size = New System.Drawing.Size(216, 304)
        Me.panelColocaciones.TabIndex = 13
        '
        'labelTipoPapel
        '
        Me.labelTipoPapel.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelTipoPapel.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipoPapel.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTipoPapel.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelTipoPapel.Location = New System.Drawing.Point(24, 24)
        Me.labelTipoPapel.Multiline = True
        Me.labelTipoPapel.Name = "labelTipoPapel"
        Me.labelTipoPapel.ReadOnly = True
        Me.labelTipoPapel.ResourceKeyForTooltip = Nothing
        Me.labelTipoPapel.Size = New System.Drawing.Size(72, 20)
        Me.labelTipoPapel.TabIndex = 8
        Me.labelTipoPapel.TabStop = False
        Me.labelTipoPapel.Text = "Tipo Papel"
        '
        'comboTipoPapel
        '
        Me.comboTipoPapel.AutoComplete = False
        Me.comboTipoPapel.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.comboTipoPapel.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboTipoPapel.DisplayMember = Nothing
        Me.comboTipoPapel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTipoPapel.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTipoPapel.Location = New System.Drawing.Point(192, 16)
        Me.comboTipoPapel.Name = "comboTipoPapel"
        Me.comboTipoPapel.ResourceKeyForTooltip = Nothing
        Me.comboTipoPapel.Size = New System.Drawing.Size(176, 24)
        Me.comboTipoPapel.TabIndex = 8
        Me.comboTipoPapel.ValueMember = Nothing
        '
        'labelPor
        '
        Me.labelPor.BackColor = System.Drawing.Color.FromArgb(CType(227, Byte), CType(227, Byte), CType(227, Byte))
        Me.labelPor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPor.Enabled = False
        Me.labelPor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPor.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelPor.Location = New System.Drawing.Point(272, 56)
        Me.labelPor.Multiline = True
        Me.labelPor.Name = "labelPor"
        Me.labelPor.ReadOnly = True
        Me.labelPor.ResourceKeyForTooltip = Nothing
        Me.labelPor.Size = New System.Drawing.Size(16, 20)
        Me.labelPor.TabIndex = 28
        Me.labelPor.TabStop = False
        Me.labelPor.Text = "X"
        '
        'NUpDownYPegPorPag
        '
        Me.NUpDownYPegPorPag.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.NUpDownYPegPorPag.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.NUpDownYPegPorPag.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.NUpDownYPegPorPag.Location = New System.Drawing.Point(320, 48)
        Me.NUpDownYPegPorPag.Name = "NUpDownYPegPorPag"
        Me.NUpDownYPegPorPag.ResourceKeyForTooltip = Nothing
        Me.NUpDownYPegPorPag.Size = New System.Drawing.Size(48, 24)
        Me.NUpDownYPegPorPag.TabIndex = 10
        '
        'NumUpDownMargenIzquierdo
        '
        Me.NumUpDownMargenIzquierdo.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.NumUpDownMargenIzquierdo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.NumUpDownMargenIzquierdo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.NumUpDownMargenIzquierdo.Location = New System.Drawing.Point(256, 144)
        Me.NumUpDownMargenIzquierdo.Maximum = New Decimal(New Integer() {400, 0, 0, 0})
        Me.NumUpDownMargenIzquierdo.Name = "NumUpDownMargenIzquierdo"
        Me.NumUpDownMargenIzquierdo.ResourceKeyForTooltip = Nothing
        Me.NumUpDownMargenIzquierdo.Size = New System.Drawing.Size(72, 24)
        Me.NumUpDownMargenIzquierdo.TabIndex = 39
        '
        'NumUpDownMargenSupeior
        '
        Me.NumUpDownMargenSupeior.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.NumUpDownMargenSupeior.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.NumUpDownMargenSupeior.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.NumUpDownMargenSupeior.Location = New System.Drawing.Point(256, 120)
        Me.NumUpDownMargenSupeior.Maximum = New Decimal(New Integer() {400, 0, 0, 0})
        Me.NumUpDownMargenSupeior.Name = "NumUpDownMargenSupeior"
        Me.NumUpDownMargenSupeior.ResourceKeyForTooltip = Nothing
        Me.NumUpDownMargenSupeior.Size = New System.Drawing.Size(72, 24)
        Me.NumUpDownMargenSupeior.TabIndex = 36
        '
        'labelMargenIzquierdo
        '
        Me.labelMargenIzquierdo.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelMargenIzquierdo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMargenIzquierdo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelMargenIzquierdo.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelMargenIzquierdo.Location = New System.Drawing.Point(32, 144)
        Me.labelMargenIzquierdo.Multiline = True
        Me.labelMargenIzquierdo.Name = "labelMargenIzquierdo"
        Me.labelMargenIzquierdo.ReadOnly = True
        Me.labelMargenIzquierdo.ResourceKeyForTooltip = Nothing
        Me.labelMargenIzquierdo.Size = New System.Drawing.Size(184, 20)
        Me.labelMargenIzquierdo.TabIndex = 38
        Me.labelMargenIzquierdo.TabStop = False
        Me.labelMargenIzquierdo.Text = "Margen Izquierdo"
        '
        'labelMargenSuperior
        '
        Me.labelMargenSuperior.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelMargenSuperior.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMargenSuperior.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelMargenSuperior.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelMargenSuperior.Location = New System.Drawing.Point(32, 120)
        Me.labelMargenSuperior.Multiline = True
        Me.labelMargenSuperior.Name = "labelMargenSuperior"
        Me.labelMargenSuperior.ReadOnly = True
        Me.labelMargenSuperior.ResourceKeyForTooltip = Nothing
        Me.labelMargenSuperior.Size = New System.Drawing.Size(192, 20)
        Me.labelMargenSuperior.TabIndex = 37
        Me.labelMargenSuperior.TabStop = False
        Me.labelMargenSuperior.Text = "Margen superior"
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.btGuardarConfiguracion)
        Me.WinRoundPanel1.Controls.Add(Me.btSalir)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(664, 568)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(152, 40)
        Me.WinRoundPanel1.TabIndex = 14
        '
        'btGuardarConfiguracion
        '
        Me.btGuardarConfiguracion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btGuardarConfiguracion.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btGuardarConfiguracion.Location = New System.Drawing.Point(8, 8)
        Me.btGuardarConfiguracion.Name = "btGuardarConfiguracion"
        Me.btGuardarConfiguracion.ResourceKeyForBgImage = Nothing
        Me.btGuardarConfiguracion.ResourceKeyForTooltip = Nothing
        Me.btGuardarConfiguracion.Size = New System.Drawing.Size(136, 22)
        Me.btGuardarConfiguracion.TabIndex = 14
        Me.btGuardarConfiguracion.Text = "Guardar Configuración"
        '
        'btSalir
        '
        Me.btSalir.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btSalir.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btSalir.Location = New System.Drawing.Point(152, 8)
        Me.btSalir.Name = "btSalir"
        Me.btSalir.ResourceKeyForBgImage = Nothing
        Me.btSalir.ResourceKeyForTooltip = Nothing
        Me.btSalir.Size = New System.Drawing.Size(8, 22)
        Me.btSalir.TabIndex = 15
        Me.btSalir.Text = "Salir"
        '
        'FormConfiguracionImpresion
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(856, 622)
        Me.Controls.Add(Me.groupColocacion)
        Me.Controls.Add(Me.labelConfiguraciones)
        Me.Controls.Add(Me.labelNTotal)
        Me.Controls.Add(Me.NUpDownNumeroTotalPegatinas)
        Me.Controls.Add(Me.comboConfiguraciones)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Name = "FormConfiguracionImpresion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuracion de Pegatinas"
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.comboConfiguraciones, 0)
        Me.Controls.SetChildIndex(Me.NUpDownNumeroTotalPegatinas, 0)
        Me.Controls.SetChildIndex(Me.labelNTotal, 0)
        Me.Controls.SetChildIndex(Me.labelConfiguraciones, 0)
        Me.Controls.SetChildIndex(Me.groupColocacion, 0)
        CType(Me.NUpDownXPegPorPag, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUpDownNumeroTotalPegatinas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupColocacion.ResumeLayout(False)
        CType(Me.NUpDownTamanhoV, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUpDownTamanhoH, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUpDownDesplazamientoV, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUpDownDesplazamientoH, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupFuentes.ResumeLayout(False)
        CType(Me.NupDownTamLetra, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupVisualizacion.ResumeLayout(False)
        CType(Me.NUpDownYPegPorPag, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumUpDownMargenIzquierdo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumUpDownMargenSupeior, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
