<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCFOTramitacion
    Inherits Gui.Forms.WinForm

    'Windows Form esta reemplazando al dispositivo.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GroupBoxVisado As Gui.Forms.WinGroupBox
    Friend WithEvents ListViewVisado As Gui.Forms.WinListView
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents WinComboBoxExp As Gui.Forms.WinComboBox
    Friend WithEvents WinLabelModifica As Gui.Forms.WinLabel
    Friend WithEvents buttonAceptar As Gui.Forms.WinButton

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBoxTramite = New Gui.Forms.WinGroupBox
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.WinComboBoxExp = New Gui.Forms.WinComboBox
        Me.WinLabelModifica = New Gui.Forms.WinLabel
        Me.labelConfirmacion = New Gui.Forms.WinLabel
        Me.pictureConfirmacion = New Gui.Forms.WinPictureBox
        Me.ComboBoxEntidadTramite = New Gui.Forms.WinComboBox
        Me.labelEntidadTramitacion = New Gui.Forms.WinLabel
        Me.GroupBoxSubidaArchivos = New Gui.Forms.WinGroupBox
        Me.btnSubirArchivos = New Gui.Forms.WinButton
        Me.checkedListTiposArchivos = New System.Windows.Forms.CheckedListBox
        Me.ListViewArchivos = New Gui.Forms.WinListView
        Me.Tipo = New System.Windows.Forms.ColumnHeader
        Me.Archivo = New System.Windows.Forms.ColumnHeader
        Me.Fecha_Alta = New System.Windows.Forms.ColumnHeader
        Me.GroupBoxDiligencia = New Gui.Forms.WinGroupBox
        Me.chkDelegada = New Gui.Forms.WinCheckBox
        Me.chkUtilizada = New Gui.Forms.WinCheckBox
        Me.dtpFechaEmision = New Gui.Forms.WinDateTimePicker
        Me.dtpFechaSolicitud = New Gui.Forms.WinDateTimePicker
        Me.labelFechaEmision = New Gui.Forms.WinLabel
        Me.labelFechaSolicitud = New Gui.Forms.WinLabel
        Me.btnGuardarPrecio = New Gui.Forms.WinButton
        Me.txtPrecio = New Gui.Forms.WinTextBox
        Me.labelPrecio = New Gui.Forms.WinLabel
        Me.ComboBoxEstadoDiligencia = New Gui.Forms.WinComboBox
        Me.LabelEstadoDiligencia = New Gui.Forms.WinLabel
        Me.ComboBoxEntidadDiligencia = New Gui.Forms.WinComboBox
        Me.labelEntidadDiligencia = New Gui.Forms.WinLabel
        Me.ListViewDiligencia = New Gui.Forms.WinListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.GroupBoxVisado = New Gui.Forms.WinGroupBox
        Me.ListViewVisado = New Gui.Forms.WinListView
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.GroupBoxTramite.SuspendLayout()
        CType(Me.pictureConfirmacion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxSubidaArchivos.SuspendLayout()
        Me.GroupBoxDiligencia.SuspendLayout()
        Me.GroupBoxVisado.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxTramite
        '
        Me.GroupBoxTramite.AllowChangeColor = False
        Me.GroupBoxTramite.Controls.Add(Me.buttonAceptar)
        Me.GroupBoxTramite.Controls.Add(Me.WinComboBoxExp)
        Me.GroupBoxTramite.Controls.Add(Me.WinLabelModifica)
        Me.GroupBoxTramite.Controls.Add(Me.labelConfirmacion)
        Me.GroupBoxTramite.Controls.Add(Me.pictureConfirmacion)
        Me.GroupBoxTramite.Controls.Add(Me.ComboBoxEntidadTramite)
        Me.GroupBoxTramite.Controls.Add(Me.labelEntidadTramitacion)
        Me.GroupBoxTramite.Controls.Add(Me.GroupBoxSubidaArchivos)
        Me.GroupBoxTramite.Controls.Add(Me.ListViewArchivos)
        Me.GroupBoxTramite.enabled = True
        Me.GroupBoxTramite.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxTramite.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxTramite.Location = New System.Drawing.Point(8, 8)
        Me.GroupBoxTramite.Name = "GroupBoxTramite"
        Me.GroupBoxTramite.Size = New System.Drawing.Size(808, 230)
        Me.GroupBoxTramite.TabIndex = 1
        Me.GroupBoxTramite.TabStop = False
        Me.GroupBoxTramite.text = "Tramite"
        Me.GroupBoxTramite.text = "Tramite"
        Me.GroupBoxTramite.UseLabelTitle = True
        '
        'buttonAceptar
        '
        Me.buttonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAceptar.Location = New System.Drawing.Point(748, 202)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.ResourceKeyForBgImage = Nothing
        Me.buttonAceptar.ResourceKeyForTooltip = Nothing
        Me.buttonAceptar.Size = New System.Drawing.Size(52, 22)
        Me.buttonAceptar.TabIndex = 30
        Me.buttonAceptar.Text = "Aceptar"
        Me.buttonAceptar.Visible = False
        '
        'WinComboBoxExp
        '
        Me.WinComboBoxExp.AllowChangeColor = False
        Me.WinComboBoxExp.AutoComplete = False
        Me.WinComboBoxExp.CurrentEditionMode = Gui.EditionModes.None
        Me.WinComboBoxExp.DisplayMember = Nothing
        Me.WinComboBoxExp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxExp.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxExp.Location = New System.Drawing.Point(280, 202)
        Me.WinComboBoxExp.Name = "WinComboBoxExp"
        Me.WinComboBoxExp.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxExp.Size = New System.Drawing.Size(462, 24)
        Me.WinComboBoxExp.TabIndex = 47
        Me.WinComboBoxExp.TextoPrimerElemento = ""
        Me.WinComboBoxExp.ValueMember = Nothing
        Me.WinComboBoxExp.Visible = False
        '
        'WinLabelModifica
        '
        Me.WinLabelModifica.AllowChangeColor = False
        Me.WinLabelModifica.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelModifica.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelModifica.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelModifica.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelModifica.Location = New System.Drawing.Point(166, 200)
        Me.WinLabelModifica.Multiline = True
        Me.WinLabelModifica.Name = "WinLabelModifica"
        Me.WinLabelModifica.ReadOnly = True
        Me.WinLabelModifica.ResourceKeyForTooltip = Nothing
        Me.WinLabelModifica.Size = New System.Drawing.Size(108, 16)
        Me.WinLabelModifica.TabIndex = 247
        Me.WinLabelModifica.TabStop = False
        Me.WinLabelModifica.Text = "Doc. a modificar:"
        Me.WinLabelModifica.Visible = False
        '
        'labelConfirmacion
        '
        Me.labelConfirmacion.AllowChangeColor = False
        Me.labelConfirmacion.BackColor = System.Drawing.SystemColors.Window
        Me.labelConfirmacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelConfirmacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelConfirmacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelConfirmacion.Location = New System.Drawing.Point(40, 200)
        Me.labelConfirmacion.Multiline = True
        Me.labelConfirmacion.Name = "labelConfirmacion"
        Me.labelConfirmacion.ReadOnly = True
        Me.labelConfirmacion.ResourceKeyForTooltip = Nothing
        Me.labelConfirmacion.Size = New System.Drawing.Size(120, 16)
        Me.labelConfirmacion.TabIndex = 246
        Me.labelConfirmacion.TabStop = False
        Me.labelConfirmacion.Text = "Revisión TORTAFEN"
        '
        'pictureConfirmacion
        '
        Me.pictureConfirmacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureConfirmacion.Location = New System.Drawing.Point(16, 192)
        Me.pictureConfirmacion.Name = "pictureConfirmacion"
        Me.pictureConfirmacion.ResourceKeyForTooltip = Nothing
        Me.pictureConfirmacion.Size = New System.Drawing.Size(24, 24)
        Me.pictureConfirmacion.TabIndex = 245
        Me.pictureConfirmacion.TabStop = False
        '
        'ComboBoxEntidadTramite
        '
        Me.ComboBoxEntidadTramite.AllowChangeColor = False
        Me.ComboBoxEntidadTramite.AutoComplete = False
        Me.ComboBoxEntidadTramite.CurrentEditionMode = Gui.EditionModes.None
        Me.ComboBoxEntidadTramite.DisplayMember = Nothing
        Me.ComboBoxEntidadTramite.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxEntidadTramite.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboBoxEntidadTramite.Location = New System.Drawing.Point(144, 24)
        Me.ComboBoxEntidadTramite.Name = "ComboBoxEntidadTramite"
        Me.ComboBoxEntidadTramite.ResourceKeyForTooltip = Nothing
        Me.ComboBoxEntidadTramite.Size = New System.Drawing.Size(656, 24)
        Me.ComboBoxEntidadTramite.TabIndex = 35
        Me.ComboBoxEntidadTramite.TextoPrimerElemento = ""
        Me.ComboBoxEntidadTramite.ValueMember = Nothing
        '
        'labelEntidadTramitacion
        '
        Me.labelEntidadTramitacion.AllowChangeColor = False
        Me.labelEntidadTramitacion.BackColor = System.Drawing.SystemColors.Window
        Me.labelEntidadTramitacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEntidadTramitacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEntidadTramitacion.Location = New System.Drawing.Point(16, 24)
        Me.labelEntidadTramitacion.Multiline = True
        Me.labelEntidadTramitacion.Name = "labelEntidadTramitacion"
        Me.labelEntidadTramitacion.ReadOnly = True
        Me.labelEntidadTramitacion.ResourceKeyForTooltip = Nothing
        Me.labelEntidadTramitacion.Size = New System.Drawing.Size(128, 20)
        Me.labelEntidadTramitacion.TabIndex = 2
        Me.labelEntidadTramitacion.TabStop = False
        Me.labelEntidadTramitacion.Text = "Entidade tramitación:"
        '
        'GroupBoxSubidaArchivos
        '
        Me.GroupBoxSubidaArchivos.AllowChangeColor = False
        Me.GroupBoxSubidaArchivos.Controls.Add(Me.btnSubirArchivos)
        Me.GroupBoxSubidaArchivos.Controls.Add(Me.checkedListTiposArchivos)
        Me.GroupBoxSubidaArchivos.enabled = True
        Me.GroupBoxSubidaArchivos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxSubidaArchivos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxSubidaArchivos.Location = New System.Drawing.Point(608, 48)
        Me.GroupBoxSubidaArchivos.Name = "GroupBoxSubidaArchivos"
        Me.GroupBoxSubidaArchivos.Size = New System.Drawing.Size(192, 144)
        Me.GroupBoxSubidaArchivos.TabIndex = 1
        Me.GroupBoxSubidaArchivos.TabStop = False
        Me.GroupBoxSubidaArchivos.text = "Archivos"
        Me.GroupBoxSubidaArchivos.text = "Archivos"
        Me.GroupBoxSubidaArchivos.UseLabelTitle = True
        '
        'btnSubirArchivos
        '
        Me.btnSubirArchivos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSubirArchivos.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnSubirArchivos.Location = New System.Drawing.Point(8, 116)
        Me.btnSubirArchivos.Name = "btnSubirArchivos"
        Me.btnSubirArchivos.ResourceKeyForBgImage = Nothing
        Me.btnSubirArchivos.ResourceKeyForTooltip = Nothing
        Me.btnSubirArchivos.Size = New System.Drawing.Size(176, 22)
        Me.btnSubirArchivos.TabIndex = 29
        Me.btnSubirArchivos.Text = "Subir archivo"
        '
        'checkedListTiposArchivos
        '
        Me.checkedListTiposArchivos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.checkedListTiposArchivos.CheckOnClick = True
        Me.checkedListTiposArchivos.Location = New System.Drawing.Point(8, 16)
        Me.checkedListTiposArchivos.Name = "checkedListTiposArchivos"
        Me.checkedListTiposArchivos.Size = New System.Drawing.Size(176, 80)
        Me.checkedListTiposArchivos.TabIndex = 28
        '
        'ListViewArchivos
        '
        Me.ListViewArchivos.AllowColumnReorder = True
        Me.ListViewArchivos.BackColor = System.Drawing.Color.White
        Me.ListViewArchivos.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Tipo, Me.Archivo, Me.Fecha_Alta})
        Me.ListViewArchivos.FullRowSelect = True
        Me.ListViewArchivos.GridLines = True
        Me.ListViewArchivos.Location = New System.Drawing.Point(16, 56)
        Me.ListViewArchivos.Name = "ListViewArchivos"
        Me.ListViewArchivos.ResourceKeyForToolTip = Nothing
        Me.ListViewArchivos.ShowHandCursor = False
        Me.ListViewArchivos.Size = New System.Drawing.Size(584, 136)
        Me.ListViewArchivos.TabIndex = 0
        Me.ListViewArchivos.UseCompatibleStateImageBehavior = False
        Me.ListViewArchivos.View = System.Windows.Forms.View.Details
        '
        'Tipo
        '
        Me.Tipo.Text = "Tipo"
        Me.Tipo.Width = 165
        '
        'Archivo
        '
        Me.Archivo.Text = "Archivo"
        Me.Archivo.Width = 250
        '
        'Fecha_Alta
        '
        Me.Fecha_Alta.Text = "Fecha Alta"
        Me.Fecha_Alta.Width = 136
        '
        'GroupBoxDiligencia
        '
        Me.GroupBoxDiligencia.AllowChangeColor = False
        Me.GroupBoxDiligencia.Controls.Add(Me.chkDelegada)
        Me.GroupBoxDiligencia.Controls.Add(Me.chkUtilizada)
        Me.GroupBoxDiligencia.Controls.Add(Me.dtpFechaEmision)
        Me.GroupBoxDiligencia.Controls.Add(Me.dtpFechaSolicitud)
        Me.GroupBoxDiligencia.Controls.Add(Me.labelFechaEmision)
        Me.GroupBoxDiligencia.Controls.Add(Me.labelFechaSolicitud)
        Me.GroupBoxDiligencia.Controls.Add(Me.btnGuardarPrecio)
        Me.GroupBoxDiligencia.Controls.Add(Me.txtPrecio)
        Me.GroupBoxDiligencia.Controls.Add(Me.labelPrecio)
        Me.GroupBoxDiligencia.Controls.Add(Me.ComboBoxEstadoDiligencia)
        Me.GroupBoxDiligencia.Controls.Add(Me.LabelEstadoDiligencia)
        Me.GroupBoxDiligencia.Controls.Add(Me.ComboBoxEntidadDiligencia)
        Me.GroupBoxDiligencia.Controls.Add(Me.labelEntidadDiligencia)
        Me.GroupBoxDiligencia.Controls.Add(Me.ListViewDiligencia)
        Me.GroupBoxDiligencia.enabled = True
        Me.GroupBoxDiligencia.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxDiligencia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxDiligencia.Location = New System.Drawing.Point(8, 240)
        Me.GroupBoxDiligencia.Name = "GroupBoxDiligencia"
        Me.GroupBoxDiligencia.Size = New System.Drawing.Size(808, 152)
        Me.GroupBoxDiligencia.TabIndex = 2
        Me.GroupBoxDiligencia.TabStop = False
        Me.GroupBoxDiligencia.text = "Diligencia"
        Me.GroupBoxDiligencia.text = "Diligencia"
        Me.GroupBoxDiligencia.UseLabelTitle = True
        '
        'chkDelegada
        '
        Me.chkDelegada.Enabled = False
        Me.chkDelegada.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDelegada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.chkDelegada.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.chkDelegada.Location = New System.Drawing.Point(280, 68)
        Me.chkDelegada.Name = "chkDelegada"
        Me.chkDelegada.ResourceKeyForTooltip = Nothing
        Me.chkDelegada.Size = New System.Drawing.Size(208, 16)
        Me.chkDelegada.TabIndex = 46
        Me.chkDelegada.Text = "Emisión diligencia permitida"
        '
        'chkUtilizada
        '
        Me.chkUtilizada.Enabled = False
        Me.chkUtilizada.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkUtilizada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.chkUtilizada.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.chkUtilizada.Location = New System.Drawing.Point(280, 48)
        Me.chkUtilizada.Name = "chkUtilizada"
        Me.chkUtilizada.ResourceKeyForTooltip = Nothing
        Me.chkUtilizada.Size = New System.Drawing.Size(224, 16)
        Me.chkUtilizada.TabIndex = 45
        Me.chkUtilizada.Text = "Utilizada (para visado ou retención)"
        '
        'dtpFechaEmision
        '
        Me.dtpFechaEmision.AllowChangeColor = False
        Me.dtpFechaEmision.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtpFechaEmision.CurrentEditionMode = Gui.EditionModes.None
        Me.dtpFechaEmision.CustomFormat = "dd/MM/yyyy HH:mm:ss"
        Me.dtpFechaEmision.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtpFechaEmision.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaEmision.Location = New System.Drawing.Point(645, 78)
        Me.dtpFechaEmision.Name = "dtpFechaEmision"
        Me.dtpFechaEmision.Size = New System.Drawing.Size(155, 24)
        Me.dtpFechaEmision.TabIndex = 44
        '
        'dtpFechaSolicitud
        '
        Me.dtpFechaSolicitud.AllowChangeColor = False
        Me.dtpFechaSolicitud.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtpFechaSolicitud.CurrentEditionMode = Gui.EditionModes.None
        Me.dtpFechaSolicitud.CustomFormat = "dd/MM/yyyy HH:mm:ss"
        Me.dtpFechaSolicitud.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtpFechaSolicitud.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaSolicitud.Location = New System.Drawing.Point(645, 55)
        Me.dtpFechaSolicitud.Name = "dtpFechaSolicitud"
        Me.dtpFechaSolicitud.Size = New System.Drawing.Size(155, 24)
        Me.dtpFechaSolicitud.TabIndex = 43
        '
        'labelFechaEmision
        '
        Me.labelFechaEmision.AllowChangeColor = False
        Me.labelFechaEmision.BackColor = System.Drawing.SystemColors.Window
        Me.labelFechaEmision.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaEmision.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaEmision.Location = New System.Drawing.Point(543, 78)
        Me.labelFechaEmision.Multiline = True
        Me.labelFechaEmision.Name = "labelFechaEmision"
        Me.labelFechaEmision.ReadOnly = True
        Me.labelFechaEmision.ResourceKeyForTooltip = Nothing
        Me.labelFechaEmision.Size = New System.Drawing.Size(96, 20)
        Me.labelFechaEmision.TabIndex = 42
        Me.labelFechaEmision.TabStop = False
        Me.labelFechaEmision.Text = "Fecha emisión:"
        Me.labelFechaEmision.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labelFechaSolicitud
        '
        Me.labelFechaSolicitud.AllowChangeColor = False
        Me.labelFechaSolicitud.BackColor = System.Drawing.SystemColors.Window
        Me.labelFechaSolicitud.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaSolicitud.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaSolicitud.Location = New System.Drawing.Point(543, 55)
        Me.labelFechaSolicitud.Multiline = True
        Me.labelFechaSolicitud.Name = "labelFechaSolicitud"
        Me.labelFechaSolicitud.ReadOnly = True
        Me.labelFechaSolicitud.ResourceKeyForTooltip = Nothing
        Me.labelFechaSolicitud.Size = New System.Drawing.Size(96, 20)
        Me.labelFechaSolicitud.TabIndex = 41
        Me.labelFechaSolicitud.TabStop = False
        Me.labelFechaSolicitud.Text = "Fecha solicitud:"
        Me.labelFechaSolicitud.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnGuardarPrecio
        '
        Me.btnGuardarPrecio.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnGuardarPrecio.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnGuardarPrecio.Location = New System.Drawing.Point(736, 104)
        Me.btnGuardarPrecio.Name = "btnGuardarPrecio"
        Me.btnGuardarPrecio.ResourceKeyForBgImage = Nothing
        Me.btnGuardarPrecio.ResourceKeyForTooltip = Nothing
        Me.btnGuardarPrecio.Size = New System.Drawing.Size(56, 22)
        Me.btnGuardarPrecio.TabIndex = 40
        Me.btnGuardarPrecio.Text = "Guardar"
        Me.btnGuardarPrecio.Visible = False
        '
        'txtPrecio
        '
        Me.txtPrecio.AllowChangeColor = False
        Me.txtPrecio.CurrentEditionMode = Gui.EditionModes.None
        Me.txtPrecio.DecimalNumber = 0
        Me.txtPrecio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtPrecio.Location = New System.Drawing.Point(645, 101)
        Me.txtPrecio.MaxLength = 15
        Me.txtPrecio.Name = "txtPrecio"
        Me.txtPrecio.NumberOfDecimalDigits = 2
        Me.txtPrecio.ResourceKeyForTooltip = Nothing
        Me.txtPrecio.Size = New System.Drawing.Size(80, 24)
        Me.txtPrecio.StoreDecimalNumber = True
        Me.txtPrecio.TabIndex = 39
        Me.txtPrecio.Visible = False
        '
        'labelPrecio
        '
        Me.labelPrecio.AllowChangeColor = False
        Me.labelPrecio.BackColor = System.Drawing.SystemColors.Window
        Me.labelPrecio.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPrecio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPrecio.Location = New System.Drawing.Point(591, 105)
        Me.labelPrecio.Multiline = True
        Me.labelPrecio.Name = "labelPrecio"
        Me.labelPrecio.ReadOnly = True
        Me.labelPrecio.ResourceKeyForTooltip = Nothing
        Me.labelPrecio.Size = New System.Drawing.Size(48, 20)
        Me.labelPrecio.TabIndex = 38
        Me.labelPrecio.TabStop = False
        Me.labelPrecio.Text = "Precio:"
        Me.labelPrecio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.labelPrecio.Visible = False
        '
        'ComboBoxEstadoDiligencia
        '
        Me.ComboBoxEstadoDiligencia.AllowChangeColor = False
        Me.ComboBoxEstadoDiligencia.AutoComplete = False
        Me.ComboBoxEstadoDiligencia.CurrentEditionMode = Gui.EditionModes.None
        Me.ComboBoxEstadoDiligencia.DisplayMember = Nothing
        Me.ComboBoxEstadoDiligencia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxEstadoDiligencia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboBoxEstadoDiligencia.Location = New System.Drawing.Point(136, 48)
        Me.ComboBoxEstadoDiligencia.Name = "ComboBoxEstadoDiligencia"
        Me.ComboBoxEstadoDiligencia.ResourceKeyForTooltip = Nothing
        Me.ComboBoxEstadoDiligencia.Size = New System.Drawing.Size(128, 24)
        Me.ComboBoxEstadoDiligencia.TabIndex = 36
        Me.ComboBoxEstadoDiligencia.TextoPrimerElemento = ""
        Me.ComboBoxEstadoDiligencia.ValueMember = Nothing
        '
        'LabelEstadoDiligencia
        '
        Me.LabelEstadoDiligencia.AllowChangeColor = False
        Me.LabelEstadoDiligencia.BackColor = System.Drawing.SystemColors.Window
        Me.LabelEstadoDiligencia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEstadoDiligencia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelEstadoDiligencia.Location = New System.Drawing.Point(16, 48)
        Me.LabelEstadoDiligencia.Multiline = True
        Me.LabelEstadoDiligencia.Name = "LabelEstadoDiligencia"
        Me.LabelEstadoDiligencia.ReadOnly = True
        Me.LabelEstadoDiligencia.ResourceKeyForTooltip = Nothing
        Me.LabelEstadoDiligencia.Size = New System.Drawing.Size(56, 20)
        Me.LabelEstadoDiligencia.TabIndex = 35
        Me.LabelEstadoDiligencia.TabStop = False
        Me.LabelEstadoDiligencia.Text = "Estado:"
        '
        'ComboBoxEntidadDiligencia
        '
        Me.ComboBoxEntidadDiligencia.AllowChangeColor = False
        Me.ComboBoxEntidadDiligencia.AutoComplete = False
        Me.ComboBoxEntidadDiligencia.CurrentEditionMode = Gui.EditionModes.None
        Me.ComboBoxEntidadDiligencia.DisplayMember = Nothing
        Me.ComboBoxEntidadDiligencia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxEntidadDiligencia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboBoxEntidadDiligencia.Location = New System.Drawing.Point(136, 24)
        Me.ComboBoxEntidadDiligencia.Name = "ComboBoxEntidadDiligencia"
        Me.ComboBoxEntidadDiligencia.ResourceKeyForTooltip = Nothing
        Me.ComboBoxEntidadDiligencia.Size = New System.Drawing.Size(664, 24)
        Me.ComboBoxEntidadDiligencia.TabIndex = 34
        Me.ComboBoxEntidadDiligencia.TextoPrimerElemento = ""
        Me.ComboBoxEntidadDiligencia.ValueMember = Nothing
        '
        'labelEntidadDiligencia
        '
        Me.labelEntidadDiligencia.AllowChangeColor = False
        Me.labelEntidadDiligencia.BackColor = System.Drawing.SystemColors.Window
        Me.labelEntidadDiligencia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEntidadDiligencia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEntidadDiligencia.Location = New System.Drawing.Point(16, 24)
        Me.labelEntidadDiligencia.Multiline = True
        Me.labelEntidadDiligencia.Name = "labelEntidadDiligencia"
        Me.labelEntidadDiligencia.ReadOnly = True
        Me.labelEntidadDiligencia.ResourceKeyForTooltip = Nothing
        Me.labelEntidadDiligencia.Size = New System.Drawing.Size(120, 20)
        Me.labelEntidadDiligencia.TabIndex = 33
        Me.labelEntidadDiligencia.TabStop = False
        Me.labelEntidadDiligencia.Text = "Entidade diligencia:"
        '
        'ListViewDiligencia
        '
        Me.ListViewDiligencia.AllowColumnReorder = True
        Me.ListViewDiligencia.BackColor = System.Drawing.Color.White
        Me.ListViewDiligencia.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.ListViewDiligencia.FullRowSelect = True
        Me.ListViewDiligencia.GridLines = True
        Me.ListViewDiligencia.Location = New System.Drawing.Point(16, 88)
        Me.ListViewDiligencia.Name = "ListViewDiligencia"
        Me.ListViewDiligencia.ResourceKeyForToolTip = Nothing
        Me.ListViewDiligencia.ShowHandCursor = False
        Me.ListViewDiligencia.Size = New System.Drawing.Size(472, 54)
        Me.ListViewDiligencia.TabIndex = 1
        Me.ListViewDiligencia.UseCompatibleStateImageBehavior = False
        Me.ListViewDiligencia.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Tipo"
        Me.ColumnHeader1.Width = 80
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Archivo"
        Me.ColumnHeader2.Width = 233
        '
        'GroupBoxVisado
        '
        Me.GroupBoxVisado.AllowChangeColor = False
        Me.GroupBoxVisado.Controls.Add(Me.ListViewVisado)
        Me.GroupBoxVisado.enabled = True
        Me.GroupBoxVisado.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxVisado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxVisado.Location = New System.Drawing.Point(8, 395)
        Me.GroupBoxVisado.Name = "GroupBoxVisado"
        Me.GroupBoxVisado.Size = New System.Drawing.Size(808, 173)
        Me.GroupBoxVisado.TabIndex = 3
        Me.GroupBoxVisado.TabStop = False
        Me.GroupBoxVisado.text = "CFO visado y sellado"
        Me.GroupBoxVisado.text = "CFO visado y sellado"
        Me.GroupBoxVisado.UseLabelTitle = True
        '
        'ListViewVisado
        '
        Me.ListViewVisado.AllowColumnReorder = True
        Me.ListViewVisado.BackColor = System.Drawing.Color.White
        Me.ListViewVisado.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3, Me.ColumnHeader4})
        Me.ListViewVisado.FullRowSelect = True
        Me.ListViewVisado.GridLines = True
        Me.ListViewVisado.Location = New System.Drawing.Point(16, 24)
        Me.ListViewVisado.Name = "ListViewVisado"
        Me.ListViewVisado.ResourceKeyForToolTip = Nothing
        Me.ListViewVisado.ShowHandCursor = False
        Me.ListViewVisado.Size = New System.Drawing.Size(472, 135)
        Me.ListViewVisado.TabIndex = 2
        Me.ListViewVisado.UseCompatibleStateImageBehavior = False
        Me.ListViewVisado.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Tipo"
        Me.ColumnHeader3.Width = 80
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Archivo"
        Me.ColumnHeader4.Width = 233
        '
        'FormCFOTramitacion
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(864, 610)
        Me.Controls.Add(Me.GroupBoxVisado)
        Me.Controls.Add(Me.GroupBoxDiligencia)
        Me.Controls.Add(Me.GroupBoxTramite)
        Me.Name = "FormCFOTramitacion"
        Me.Text = "FormCFOTramitacion"
        Me.Controls.SetChildIndex(Me.GroupBoxTramite, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxDiligencia, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxVisado, 0)
        Me.GroupBoxTramite.ResumeLayout(False)
        Me.GroupBoxTramite.PerformLayout()
        CType(Me.pictureConfirmacion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxSubidaArchivos.ResumeLayout(False)
        Me.GroupBoxDiligencia.ResumeLayout(False)
        Me.GroupBoxDiligencia.PerformLayout()
        Me.GroupBoxVisado.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub


    Friend WithEvents GroupBoxTramite As Gui.Forms.WinGroupBox
    Friend WithEvents GroupBoxSubidaArchivos As Gui.Forms.WinGroupBox
    Friend WithEvents checkedListTiposArchivos As System.Windows.Forms.CheckedListBox
    Friend WithEvents ListViewArchivos As Gui.Forms.WinListView
    Friend WithEvents Tipo As System.Windows.Forms.ColumnHeader
    Friend WithEvents Archivo As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupBoxDiligencia As Gui.Forms.WinGroupBox
    Friend WithEvents ListViewDiligencia As Gui.Forms.WinListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ComboBoxEntidadDiligencia As Gui.Forms.WinComboBox
    Friend WithEvents ComboBoxEntidadTramite As Gui.Forms.WinComboBox
    Friend WithEvents LabelEstadoDiligencia As Gui.Forms.WinLabel
    Friend WithEvents ComboBoxEstadoDiligencia As Gui.Forms.WinComboBox
    Friend WithEvents labelEntidadTramitacion As Gui.Forms.WinLabel
    Friend WithEvents labelEntidadDiligencia As Gui.Forms.WinLabel
    Friend WithEvents btnSubirArchivos As Gui.Forms.WinButton
    Friend WithEvents labelConfirmacion As Gui.Forms.WinLabel
    Friend WithEvents pictureConfirmacion As Gui.Forms.WinPictureBox
    Friend WithEvents labelPrecio As Gui.Forms.WinLabel
    Friend WithEvents txtPrecio As Gui.Forms.WinTextBox
    Friend WithEvents btnGuardarPrecio As Gui.Forms.WinButton
    Friend WithEvents labelFechaSolicitud As Gui.Forms.WinLabel
    Friend WithEvents labelFechaEmision As Gui.Forms.WinLabel
    Friend WithEvents dtpFechaSolicitud As Gui.Forms.WinDateTimePicker
    Friend WithEvents dtpFechaEmision As Gui.Forms.WinDateTimePicker
    Friend WithEvents Fecha_Alta As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkUtilizada As Gui.Forms.WinCheckBox
    Friend WithEvents chkDelegada As Gui.Forms.WinCheckBox
End Class
