Imports Gui.Forms

Partial Class FormRegistro

    'Descarga el formulario limpiando los objetos creados
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents WinButtonCancelar As WinButton
    Friend WithEvents WinButtonAceptar As WinButton
    Friend WithEvents TablesManager1 As Generic.DataManager.Client.TablesManager
    Friend WithEvents comboGrupoReg As WinComboBox
    Friend WithEvents textNumeroReg As WinTextBox
    Friend WithEvents labelNumeroReg As WinLabel
    Friend WithEvents labelNumero As WinLabel
    Friend WithEvents labelFecha As WinLabel
    Friend WithEvents textNumero As WinTextBox
    Friend WithEvents comboDeptReg As WinComboBox
    Friend WithEvents labelDeptReg As WinLabel
    Friend WithEvents comboCalseDocReg As WinComboBox
    Friend WithEvents labelClaseDocReg As WinLabel
    Friend WithEvents labelRevision As WinLabel
    Friend WithEvents nupdownRevision As WinNumericUpDown
    Friend WithEvents dtPickerFechaEntrada As WinDateTimePicker
    Friend WithEvents groupCamposCtes As WinGroupBox
    Friend WithEvents groupCamposVariables As WinGroupBox
    Friend WithEvents textExtracto As WinRichTextBox
    Friend WithEvents labelExtracto As WinLabel
    Friend WithEvents labelContestadoa As WinLabel
    Friend WithEvents labelDestInt As WinLabel
    Friend WithEvents labelDestinatario As WinLabel
    Friend WithEvents labelDestino As WinLabel
    Friend WithEvents labelProcedencia As WinLabel
    Friend WithEvents labelRemitente As WinLabel
    Friend WithEvents labelProcInt As WinLabel
    Friend WithEvents labelContestadoPor As WinLabel
    Friend WithEvents comboDestInt As WinComboBox
    Friend WithEvents checkEsUltimaRevision As WinCheckBox
    Friend WithEvents comboDestinatario As WinComboBox
    Friend WithEvents comboEmpleado As WinComboBox
    Friend WithEvents textProcDest As WinTextBox
    Friend WithEvents labelGruposDocumentales As WinLabel

#Region " Código generado por el Diseñador de Windows Forms "
    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer
    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.WinRoundPanel1 = New PanelRedondo
        Me.WinButtonCancelar = New WinButton
        Me.WinButtonAceptar = New WinButton
        Me.TablesManager1 = New Generic.DataManager.Client.TablesManager(Me.components)
        Me.comboGrupoReg = New WinComboBox
        Me.textNumeroReg = New WinTextBox
        Me.labelNumeroReg = New WinLabel
        Me.groupCamposCtes = New WinGroupBox
        Me.checkEsUltimaRevision = New WinCheckBox
        Me.dtPickerFechaEntrada = New WinDateTimePicker
        Me.nupdownRevision = New WinNumericUpDown
        Me.comboDeptReg = New WinComboBox
        Me.labelDeptReg = New WinLabel
        Me.comboCalseDocReg = New WinComboBox
        Me.labelClaseDocReg = New WinLabel
        Me.textNumero = New WinTextBox
        Me.labelRevision = New WinLabel
        Me.labelFecha = New WinLabel
        Me.labelNumero = New WinLabel
        Me.groupCamposVariables = New WinGroupBox
        Me.textProcDest = New WinTextBox
        Me.comboEmpleado = New WinComboBox
        Me.comboDestinatario = New WinComboBox
        Me.comboDestInt = New WinComboBox
        Me.labelContestadoPor = New WinLabel
        Me.textExtracto = New WinRichTextBox
        Me.labelExtracto = New WinLabel
        Me.labelContestadoa = New WinLabel
        Me.labelDestInt = New WinLabel
        Me.labelDestinatario = New WinLabel
        Me.labelDestino = New WinLabel
        Me.labelProcedencia = New WinLabel
        Me.labelRemitente = New WinLabel
        Me.labelProcInt = New WinLabel
        Me.labelGruposDocumentales = New WinLabel
        Me.WinRoundPanel1.SuspendLayout()
        Me.groupCamposCtes.SuspendLayout()
        CType(Me.nupdownRevision, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupCamposVariables.SuspendLayout()
        Me.SuspendLayout()
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonAceptar)
        Me.WinRoundPanel1.Enabled = False
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(544, 568)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(210, 42)
        Me.WinRoundPanel1.TabIndex = 8
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(110, 10)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(90, 22)
        Me.WinButtonCancelar.TabIndex = 25
        Me.WinButtonCancelar.Text = "Cancelar"
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(10, 10)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(90, 22)
        Me.WinButtonAceptar.TabIndex = 24
        Me.WinButtonAceptar.Text = "Aceptar"
        '
        'TablesManager1
        '
        Me.TablesManager1.AuditDBValues = Nothing
        Me.TablesManager1.CheckEndDate = False
        Me.TablesManager1.DeleteRowDelegate = Nothing
        Me.TablesManager1.HasLogicDelete = False
        Me.TablesManager1.Height = 0
        Me.TablesManager1.LogicDeleteFilter = Nothing
        Me.TablesManager1.MasterTables = Nothing
        Me.TablesManager1.ResourceKeyForDateCheckError = Nothing
        Me.TablesManager1.ResourceKeyForTitle = Nothing
        Me.TablesManager1.RestoreRowDelegate = Nothing
        Me.TablesManager1.Width = 0
        '
        'comboGrupoReg
        '
        Me.comboGrupoReg.AutoComplete = False
        Me.comboGrupoReg.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.comboGrupoReg.CurrentEditionMode = Gui.EditionModes.None
        Me.comboGrupoReg.DisplayMember = Nothing
        Me.comboGrupoReg.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboGrupoReg.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboGrupoReg.Location = New System.Drawing.Point(176, 32)
        Me.comboGrupoReg.Name = "comboGrupoReg"
        Me.comboGrupoReg.ResourceKeyForTooltip = Nothing
        Me.comboGrupoReg.Size = New System.Drawing.Size(224, 24)
        Me.comboGrupoReg.TabIndex = 0
        Me.comboGrupoReg.ValueMember = Nothing
        '
        'textNumeroReg
        '
        Me.textNumeroReg.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.textNumeroReg.CurrentEditionMode = Gui.EditionModes.None
        Me.textNumeroReg.DecimalNumber = 0
        Me.textNumeroReg.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textNumeroReg.Location = New System.Drawing.Point(608, 32)
        Me.textNumeroReg.Name = "textNumeroReg"
        Me.textNumeroReg.NumberOfDecimalDigits = 2
        Me.textNumeroReg.ResourceKeyForTooltip = Nothing
        Me.textNumeroReg.StoreDecimalNumber = False
        Me.textNumeroReg.TabIndex = 2
        Me.textNumeroReg.Text = ""
        '
        'labelNumeroReg
        '
        Me.labelNumeroReg.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelNumeroReg.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNumeroReg.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelNumeroReg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelNumeroReg.Location = New System.Drawing.Point(424, 32)
        Me.labelNumeroReg.Multiline = True
        Me.labelNumeroReg.Name = "labelNumeroReg"
        Me.labelNumeroReg.ReadOnly = True
        Me.labelNumeroReg.ResourceKeyForTooltip = Nothing
        Me.labelNumeroReg.Size = New System.Drawing.Size(152, 23)
        Me.labelNumeroReg.TabIndex = 1
        Me.labelNumeroReg.TabStop = False
        Me.labelNumeroReg.Text = "Número "
        '
        'groupCamposCtes
        '
        Me.groupCamposCtes.Controls.Add(Me.checkEsUltimaRevision)
        Me.groupCamposCtes.Controls.Add(Me.dtPickerFechaEntrada)
        Me.groupCamposCtes.Controls.Add(Me.nupdownRevision)
        Me.groupCamposCtes.Controls.Add(Me.comboDeptReg)
        Me.groupCamposCtes.Controls.Add(Me.labelDeptReg)
        Me.groupCamposCtes.Controls.Add(Me.comboCalseDocReg)
        Me.groupCamposCtes.Controls.Add(Me.labelClaseDocReg)
        Me.groupCamposCtes.Controls.Add(Me.textNumero)
        Me.groupCamposCtes.Controls.Add(Me.labelRevision)
        Me.groupCamposCtes.Controls.Add(Me.labelFecha)
        Me.groupCamposCtes.Controls.Add(Me.labelNumero)
        Me.groupCamposCtes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupCamposCtes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupCamposCtes.Location = New System.Drawing.Point(56, 80)
        Me.groupCamposCtes.Name = "groupCamposCtes"
        Me.groupCamposCtes.Size = New System.Drawing.Size(656, 160)
        Me.groupCamposCtes.TabIndex = 12
        Me.groupCamposCtes.TabStop = False
        '
        'checkEsUltimaRevision
        '
        Me.checkEsUltimaRevision.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkEsUltimaRevision.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkEsUltimaRevision.Location = New System.Drawing.Point(16, 120)
        Me.checkEsUltimaRevision.Name = "checkEsUltimaRevision"
        Me.checkEsUltimaRevision.ResourceKeyForTooltip = Nothing
        Me.checkEsUltimaRevision.Size = New System.Drawing.Size(160, 24)
        Me.checkEsUltimaRevision.TabIndex = 9
        Me.checkEsUltimaRevision.Text = "EsUltimaRevision"
        '
        'dtPickerFechaEntrada
        '
        Me.dtPickerFechaEntrada.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtPickerFechaEntrada.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtPickerFechaEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtPickerFechaEntrada.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPickerFechaEntrada.Location = New System.Drawing.Point(80, 56)
        Me.dtPickerFechaEntrada.Name = "dtPickerFechaEntrada"
        Me.dtPickerFechaEntrada.Size = New System.Drawing.Size(104, 24)
        Me.dtPickerFechaEntrada.TabIndex = 6
        '
        'nupdownRevision
        '
        Me.nupdownRevision.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.nupdownRevision.CurrentEditionMode = Gui.EditionModes.None
        Me.nupdownRevision.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.nupdownRevision.Location = New System.Drawing.Point(80, 88)
        Me.nupdownRevision.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nupdownRevision.Name = "nupdownRevision"
        Me.nupdownRevision.ResourceKeyForTooltip = Nothing
        Me.nupdownRevision.Size = New System.Drawing.Size(56, 24)
        Me.nupdownRevision.TabIndex = 8
        '
        'comboDeptReg
        '
        Me.comboDeptReg.AutoComplete = False
        Me.comboDeptReg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.comboDeptReg.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboDeptReg.DisplayMember = Nothing
        Me.comboDeptReg.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboDeptReg.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboDeptReg.Location = New System.Drawing.Point(448, 80)
        Me.comboDeptReg.Name = "comboDeptReg"
        Me.comboDeptReg.ResourceKeyForTooltip = Nothing
        Me.comboDeptReg.Size = New System.Drawing.Size(200, 24)
        Me.comboDeptReg.TabIndex = 13
        Me.comboDeptReg.ValueMember = Nothing
        '
        'labelDeptReg
        '
        Me.labelDeptReg.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelDeptReg.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDeptReg.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDeptReg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDeptReg.Location = New System.Drawing.Point(264, 80)
        Me.labelDeptReg.Multiline = True
        Me.labelDeptReg.Name = "labelDeptReg"
        Me.labelDeptReg.ReadOnly = True
        Me.labelDeptReg.ResourceKeyForTooltip = Nothing
        Me.labelDeptReg.Size = New System.Drawing.Size(184, 23)
        Me.labelDeptReg.TabIndex = 12
        Me.labelDeptReg.TabStop = False
        Me.labelDeptReg.Text = "Departamento de Origen"
        '
        'comboCalseDocReg
        '
        Me.comboCalseDocReg.AutoComplete = False
        Me.comboCalseDocReg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.comboCalseDocReg.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboCalseDocReg.DisplayMember = Nothing
        Me.comboCalseDocReg.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboCalseDocReg.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboCalseDocReg.Location = New System.Drawing.Point(448, 24)
        Me.comboCalseDocReg.Name = "comboCalseDocReg"
        Me.comboCalseDocReg.ResourceKeyForTooltip = Nothing
        Me.comboCalseDocReg.Size = New System.Drawing.Size(200, 24)
        Me.comboCalseDocReg.TabIndex = 11
        Me.comboCalseDocReg.ValueMember = Nothing
        '
        'labelClaseDocReg
        '
        Me.labelClaseDocReg.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelClaseDocReg.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelClaseDocReg.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelClaseDocReg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelClaseDocReg.Location = New System.Drawing.Point(264, 24)
        Me.labelClaseDocReg.Multiline = True
        Me.labelClaseDocReg.Name = "labelClaseDocReg"
        Me.labelClaseDocReg.ReadOnly = True
        Me.labelClaseDocReg.ResourceKeyForTooltip = Nothing
        Me.labelClaseDocReg.Size = New System.Drawing.Size(184, 23)
        Me.labelClaseDocReg.TabIndex = 10
        Me.labelClaseDocReg.TabStop = False
        Me.labelClaseDocReg.Text = "Clase Documento"
        '
        'textNumero
        '
        Me.textNumero.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.textNumero.CurrentEditionMode = Gui.EditionModes.None
        Me.textNumero.DecimalNumber = 0
        Me.textNumero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textNumero.Location = New System.Drawing.Point(80, 24)
        Me.textNumero.Name = "textNumero"
        Me.textNumero.NumberOfDecimalDigits = 2
        Me.textNumero.ResourceKeyForTooltip = Nothing
        Me.textNumero.Size = New System.Drawing.Size(104, 24)
        Me.textNumero.StoreDecimalNumber = False
        Me.textNumero.TabIndex = 4
        Me.textNumero.Text = ""
        '
        'labelRevision
        '
        Me.labelRevision.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelRevision.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelRevision.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelRevision.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelRevision.Location = New System.Drawing.Point(16, 88)
        Me.labelRevision.Multiline = True
        Me.labelRevision.Name = "labelRevision"
        Me.labelRevision.ReadOnly = True
        Me.labelRevision.ResourceKeyForTooltip = Nothing
        Me.labelRevision.Size = New System.Drawing.Size(56, 20)
        Me.labelRevision.TabIndex = 7
        Me.labelRevision.TabStop = False
        Me.labelRevision.Text = "Revisión"
        '
        'labelFecha
        '
        Me.labelFecha.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelFecha.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFecha.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFecha.Location = New System.Drawing.Point(16, 56)
        Me.labelFecha.Multiline = True
        Me.labelFecha.Name = "labelFecha"
        Me.labelFecha.ReadOnly = True
        Me.labelFecha.ResourceKeyForTooltip = Nothing
        Me.labelFecha.Size = New System.Drawing.Size(40, 20)
        Me.labelFecha.TabIndex = 5
        Me.labelFecha.TabStop = False
        Me.labelFecha.Text = "Fecha"
        '
        'labelNumero
        '
        Me.labelNumero.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelNumero.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNumero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelNumero.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelNumero.Location = New System.Drawing.Point(16, 24)
        Me.labelNumero.Multiline = True
        Me.labelNumero.Name = "labelNumero"
        Me.labelNumero.ReadOnly = True
        Me.labelNumero.ResourceKeyForTooltip = Nothing
        Me.labelNumero.Size = New System.Drawing.Size(56, 20)
        Me.labelNumero.TabIndex = 3
        Me.labelNumero.TabStop = False
        Me.labelNumero.Text = "Número"
        '
        'groupCamposVariables
        '
        Me.groupCamposVariables.Controls.Add(Me.textProcDest)
        Me.groupCamposVariables.Controls.Add(Me.comboEmpleado)
        Me.groupCamposVariables.Controls.Add(Me.comboDestinatario)
        Me.groupCamposVariables.Controls.Add(Me.comboDestInt)
        Me.groupCamposVariables.Controls.Add(Me.labelContestadoPor)
        Me.groupCamposVariables.Controls.Add(Me.textExtracto)
        Me.groupCamposVariables.Controls.Add(Me.labelExtracto)
        Me.groupCamposVariables.Controls.Add(Me.labelContestadoa)
        Me.groupCamposVariables.Controls.Add(Me.labelDestInt)
        Me.groupCamposVariables.Controls.Add(Me.labelDestinatario)
        Me.groupCamposVariables.Controls.Add(Me.labelDestino)
        Me.groupCamposVariables.Controls.Add(Me.labelProcedencia)
        Me.groupCamposVariables.Controls.Add(Me.labelRemitente)
        Me.groupCamposVariables.Controls.Add(Me.labelProcInt)
        Me.groupCamposVariables.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupCamposVariables.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupCamposVariables.Location = New System.Drawing.Point(56, 248)
        Me.groupCamposVariables.Name = "groupCamposVariables"
        Me.groupCamposVariables.Size = New System.Drawing.Size(656, 256)
        Me.groupCamposVariables.TabIndex = 13
        Me.groupCamposVariables.TabStop = False
        '
        'textProcDest
        '
        Me.textProcDest.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textProcDest.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textProcDest.DecimalNumber = 0
        Me.textProcDest.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textProcDest.Location = New System.Drawing.Point(136, 24)
        Me.textProcDest.Name = "textProcDest"
        Me.textProcDest.NumberOfDecimalDigits = 2
        Me.textProcDest.ResourceKeyForTooltip = Nothing
        Me.textProcDest.Size = New System.Drawing.Size(512, 24)
        Me.textProcDest.StoreDecimalNumber = False
        Me.textProcDest.TabIndex = 15
        Me.textProcDest.Text = ""
        '
        'comboEmpleado
        '
        Me.comboEmpleado.AutoComplete = False
        Me.comboEmpleado.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.comboEmpleado.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboEmpleado.DisplayMember = Nothing
        Me.comboEmpleado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple
        Me.comboEmpleado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboEmpleado.Location = New System.Drawing.Point(136, 144)
        Me.comboEmpleado.Name = "comboEmpleado"
        Me.comboEmpleado.ResourceKeyForTooltip = Nothing
        Me.comboEmpleado.Size = New System.Drawing.Size(512, 24)
        Me.comboEmpleado.TabIndex = 21
        Me.comboEmpleado.ValueMember = Nothing
        '
        'comboDestinatario
        '
        Me.comboDestinatario.AutoComplete = False
        Me.comboDestinatario.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.comboDestinatario.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboDestinatario.DisplayMember = Nothing
        Me.comboDestinatario.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple
        Me.comboDestinatario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboDestinatario.Location = New System.Drawing.Point(136, 64)
        Me.comboDestinatario.Name = "comboDestinatario"
        Me.comboDestinatario.ResourceKeyForTooltip = Nothing
        Me.comboDestinatario.Size = New System.Drawing.Size(512, 24)
        Me.comboDestinatario.TabIndex = 17
        Me.comboDestinatario.ValueMember = Nothing
        '
        'comboDestInt
        '
        Me.comboDestInt.AutoComplete = False
        Me.comboDestInt.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.comboDestInt.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboDestInt.DisplayMember = Nothing
        Me.comboDestInt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboDestInt.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboDestInt.Location = New System.Drawing.Point(136, 104)
        Me.comboDestInt.Name = "comboDestInt"
        Me.comboDestInt.ResourceKeyForTooltip = Nothing
        Me.comboDestInt.Size = New System.Drawing.Size(512, 24)
        Me.comboDestInt.TabIndex = 19
        Me.comboDestInt.ValueMember = Nothing
        '
        'labelContestadoPor
        '
        Me.labelContestadoPor.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelContestadoPor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelContestadoPor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelContestadoPor.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelContestadoPor.Location = New System.Drawing.Point(16, 144)
        Me.labelContestadoPor.Multiline = True
        Me.labelContestadoPor.Name = "labelContestadoPor"
        Me.labelContestadoPor.ReadOnly = True
        Me.labelContestadoPor.ResourceKeyForTooltip = Nothing
        Me.labelContestadoPor.Size = New System.Drawing.Size(104, 23)
        Me.labelContestadoPor.TabIndex = 20
        Me.labelContestadoPor.TabStop = False
        Me.labelContestadoPor.Text = "Contestado por"
        '
        'textExtracto
        '
        Me.textExtracto.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textExtracto.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textExtracto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textExtracto.Location = New System.Drawing.Point(136, 184)
        Me.textExtracto.Name = "textExtracto"
        Me.textExtracto.ResourceKeyForTooltip = Nothing
        Me.textExtracto.Size = New System.Drawing.Size(512, 56)
        Me.textExtracto.TabIndex = 23
        Me.textExtracto.Text = ""
        '
        'labelExtracto
        '
        Me.labelExtracto.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelExtracto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelExtracto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelExtracto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelExtracto.Location = New System.Drawing.Point(16, 184)
        Me.labelExtracto.Multiline = True
        Me.labelExtracto.Name = "labelExtracto"
        Me.labelExtracto.ReadOnly = True
        Me.labelExtracto.ResourceKeyForTooltip = Nothing
        Me.labelExtracto.Size = New System.Drawing.Size(104, 20)
        Me.labelExtracto.TabIndex = 22
        Me.labelExtracto.TabStop = False
        Me.labelExtracto.Text = "Extracto"
        '
        'labelContestadoa
        '
        Me.labelContestadoa.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelContestadoa.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelContestadoa.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelContestadoa.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelContestadoa.Location = New System.Drawing.Point(16, 144)
        Me.labelContestadoa.Multiline = True
        Me.labelContestadoa.Name = "labelContestadoa"
        Me.labelContestadoa.ReadOnly = True
        Me.labelContestadoa.ResourceKeyForTooltip = Nothing
        Me.labelContestadoa.Size = New System.Drawing.Size(100, 20)
        Me.labelContestadoa.TabIndex = 6
        Me.labelContestadoa.TabStop = False
        Me.labelContestadoa.Text = "Contestado a"
        '
        'labelDestInt
        '
        Me.labelDestInt.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelDestInt.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDestInt.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDestInt.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDestInt.Location = New System.Drawing.Point(16, 104)
        Me.labelDestInt.Multiline = True
        Me.labelDestInt.Name = "labelDestInt"
        Me.labelDestInt.ReadOnly = True
        Me.labelDestInt.ResourceKeyForTooltip = Nothing
        Me.labelDestInt.Size = New System.Drawing.Size(104, 23)
        Me.labelDestInt.TabIndex = 18
        Me.labelDestInt.TabStop = False
        Me.labelDestInt.Text = "Destino Int."
        '
        'labelDestinatario
        '
        Me.labelDestinatario.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelDestinatario.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDestinatario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDestinatario.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDestinatario.Location = New System.Drawing.Point(16, 64)
        Me.labelDestinatario.Multiline = True
        Me.labelDestinatario.Name = "labelDestinatario"
        Me.labelDestinatario.ReadOnly = True
        Me.labelDestinatario.ResourceKeyForTooltip = Nothing
        Me.labelDestinatario.Size = New System.Drawing.Size(100, 20)
        Me.labelDestinatario.TabIndex = 16
        Me.labelDestinatario.TabStop = False
        Me.labelDestinatario.Text = "Destinatario"
        '
        'labelDestino
        '
        Me.labelDestino.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelDestino.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDestino.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDestino.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDestino.Location = New System.Drawing.Point(16, 24)
        Me.labelDestino.Multiline = True
        Me.labelDestino.Name = "labelDestino"
        Me.labelDestino.ReadOnly = True
        Me.labelDestino.ResourceKeyForTooltip = Nothing
        Me.labelDestino.Size = New System.Drawing.Size(100, 20)
        Me.labelDestino.TabIndex = 14
        Me.labelDestino.TabStop = False
        Me.labelDestino.Text = "Destino"
        '
        'labelProcedencia
        '
        Me.labelProcedencia.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelProcedencia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelProcedencia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelProcedencia.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelProcedencia.Location = New System.Drawing.Point(16, 24)
        Me.labelProcedencia.Multiline = True
        Me.labelProcedencia.Name = "labelProcedencia"
        Me.labelProcedencia.ReadOnly = True
        Me.labelProcedencia.ResourceKeyForTooltip = Nothing
        Me.labelProcedencia.Size = New System.Drawing.Size(100, 20)
        Me.labelProcedencia.TabIndex = 14
        Me.labelProcedencia.TabStop = False
        Me.labelProcedencia.Text = "Procedencia"
        '
        'labelRemitente
        '
        Me.labelRemitente.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelRemitente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelRemitente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelRemitente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelRemitente.Location = New System.Drawing.Point(16, 64)
        Me.labelRemitente.Multiline = True
        Me.labelRemitente.Name = "labelRemitente"
        Me.labelRemitente.ReadOnly = True
        Me.labelRemitente.ResourceKeyForTooltip = Nothing
        Me.labelRemitente.Size = New System.Drawing.Size(100, 20)
        Me.labelRemitente.TabIndex = 14
        Me.labelRemitente.TabStop = False
        Me.labelRemitente.Text = "Remitente"
        '
        'labelProcInt
        '
        Me.labelProcInt.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelProcInt.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelProcInt.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelProcInt.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelProcInt.Location = New System.Drawing.Point(16, 104)
        Me.labelProcInt.Multiline = True
        Me.labelProcInt.Name = "labelProcInt"
        Me.labelProcInt.ReadOnly = True
        Me.labelProcInt.ResourceKeyForTooltip = Nothing
        Me.labelProcInt.Size = New System.Drawing.Size(104, 23)
        Me.labelProcInt.TabIndex = 14
        Me.labelProcInt.TabStop = False
        Me.labelProcInt.Text = "Procedencia Int."
        '
        'labelGruposDocumentales
        '
        Me.labelGruposDocumentales.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelGruposDocumentales.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelGruposDocumentales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelGruposDocumentales.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelGruposDocumentales.Location = New System.Drawing.Point(56, 32)
        Me.labelGruposDocumentales.Multiline = True
        Me.labelGruposDocumentales.Name = "labelGruposDocumentales"
        Me.labelGruposDocumentales.ReadOnly = True
        Me.labelGruposDocumentales.ResourceKeyForTooltip = Nothing
        Me.labelGruposDocumentales.Size = New System.Drawing.Size(112, 23)
        Me.labelGruposDocumentales.TabIndex = 14
        Me.labelGruposDocumentales.TabStop = False
        Me.labelGruposDocumentales.Text = "Grupo"
        '
        'FormRegistro
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(808, 694)
        Me.Controls.Add(Me.labelGruposDocumentales)
        Me.Controls.Add(Me.groupCamposVariables)
        Me.Controls.Add(Me.groupCamposCtes)
        Me.Controls.Add(Me.labelNumeroReg)
        Me.Controls.Add(Me.textNumeroReg)
        Me.Controls.Add(Me.comboGrupoReg)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Name = "FormRegistro"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Registro"
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.comboGrupoReg, 0)
        Me.Controls.SetChildIndex(Me.textNumeroReg, 0)
        Me.Controls.SetChildIndex(Me.labelNumeroReg, 0)
        Me.Controls.SetChildIndex(Me.groupCamposCtes, 0)
        Me.Controls.SetChildIndex(Me.groupCamposVariables, 0)
        Me.Controls.SetChildIndex(Me.labelGruposDocumentales, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.groupCamposCtes.ResumeLayout(False)
        CType(Me.nupdownRevision, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupCamposVariables.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
