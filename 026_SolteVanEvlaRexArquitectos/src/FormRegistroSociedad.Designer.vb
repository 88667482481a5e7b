Partial Class FormRegistroSociedad
    Inherits Gui.Forms.WinForm

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Dim gridStyleInfo15 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridRegistro = New Gui.Forms.WinDataGrid
        Me.lblRegistroMercantil = New Gui.Forms.WinLabel
        Me.ImageListIconos = New System.Windows.Forms.ImageList(Me.components)
        Me.grpInscripcionMercantil = New Gui.Forms.WinGroupBox
        Me.TextBoxProtocolo = New Gui.Forms.WinTextBox
        Me.WinLabelNumeroProtocolo = New Gui.Forms.WinLabel
        Me.cmbConcellos = New Gui.Forms.WinComboBox
        Me.dtpFechaEscrituras = New Gui.Forms.WinDateTimePicker
        Me.lblFechaEscrituras = New Gui.Forms.WinLabel
        Me.dtpFechaInscripcion = New Gui.Forms.WinDateTimePicker
        Me.lblFechaInscripcion = New Gui.Forms.WinLabel
        Me.txtNotario = New Gui.Forms.WinTextBox
        Me.lblLugar = New Gui.Forms.WinLabel
        Me.lblNotario = New Gui.Forms.WinLabel
        Me.PanelRedondo2 = New SolteVan.EvlaRex.PanelRedondo
        Me.WinButtonCancelar = New Gui.Forms.WinButton
        Me.WinButtonAceptar = New Gui.Forms.WinButton
        Me.grpDatosEliminacion = New Gui.Forms.WinGroupBox
        Me.lblTipoBorrado = New Gui.Forms.WinLabel
        Me.cmbTiposBorrado = New Gui.Forms.WinComboBox
        Me.PanelRedondo1 = New SolteVan.EvlaRex.PanelRedondo
        Me.WinButtonCancelarEliminacion = New Gui.Forms.WinButton
        Me.WinButtonAceptarEliminacion = New Gui.Forms.WinButton
        Me.rbtEliminados = New Gui.Forms.WinRadioButton
        Me.rbtVigentes = New Gui.Forms.WinRadioButton
        CType(Me.GridRegistro, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpInscripcionMercantil.SuspendLayout()
        Me.PanelRedondo2.SuspendLayout()
        Me.grpDatosEliminacion.SuspendLayout()
        Me.PanelRedondo1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridRegistro
        '
        Me.GridRegistro.AllowDragSelectedCols = True
        Me.GridRegistro.AllowResizeToFit = False
        Me.GridRegistro.AllowSelection = CType(207, Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.GridRegistro.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridRegistro.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridRegistro.EnableAddNew = False
        Me.GridRegistro.EnableEdit = False
        Me.GridRegistro.EnableRemove = False
        Me.GridRegistro.ExtendedTextColumns = Nothing
        Me.GridRegistro.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridRegistro.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridRegistro.Location = New System.Drawing.Point(16, 40)
        Me.GridRegistro.Name = "GridRegistro"
        Me.GridRegistro.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridRegistro.ResourceKeyForTooltip = Nothing
        Me.GridRegistro.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridRegistro.ShowHandCursor = False
        Me.GridRegistro.ShowPopUpForText = False
        Me.GridRegistro.Size = New System.Drawing.Size(712, 104)
        Me.GridRegistro.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridRegistro.TabIndex = 30
        gridStyleInfo15.CheckBoxOptions.CheckedValue = "1"
        gridStyleInfo15.CheckBoxOptions.UncheckedValue = "0"
        gridStyleInfo15.Font.Bold = False
        gridStyleInfo15.Font.Facename = "Tahoma"
        gridStyleInfo15.Font.Italic = False
        gridStyleInfo15.Font.Size = 8.0!
        gridStyleInfo15.Font.Strikeout = False
        gridStyleInfo15.Font.Underline = False
        Me.GridRegistro.TableStyle = gridStyleInfo15
        Me.GridRegistro.ThemesEnabled = True
        '
        'lblRegistroMercantil
        '
        Me.lblRegistroMercantil.AllowChangeColor = False
        Me.lblRegistroMercantil.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblRegistroMercantil.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblRegistroMercantil.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblRegistroMercantil.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblRegistroMercantil.Location = New System.Drawing.Point(16, 16)
        Me.lblRegistroMercantil.Multiline = True
        Me.lblRegistroMercantil.Name = "lblRegistroMercantil"
        Me.lblRegistroMercantil.ReadOnly = True
        Me.lblRegistroMercantil.ResourceKeyForTooltip = Nothing
        Me.lblRegistroMercantil.Size = New System.Drawing.Size(144, 16)
        Me.lblRegistroMercantil.TabIndex = 31
        Me.lblRegistroMercantil.TabStop = False
        Me.lblRegistroMercantil.Text = "Registro Mercantil"
        '
        'ImageListIconos
        '
        Me.ImageListIconos.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListIconos.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListIconos.TransparentColor = System.Drawing.Color.Transparent
        '
        'grpInscripcionMercantil
        '
        Me.grpInscripcionMercantil.AllowChangeColor = False
        Me.grpInscripcionMercantil.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.grpInscripcionMercantil.Controls.Add(Me.TextBoxProtocolo)
        Me.grpInscripcionMercantil.Controls.Add(Me.WinLabelNumeroProtocolo)
        Me.grpInscripcionMercantil.Controls.Add(Me.cmbConcellos)
        Me.grpInscripcionMercantil.Controls.Add(Me.dtpFechaEscrituras)
        Me.grpInscripcionMercantil.Controls.Add(Me.lblFechaEscrituras)
        Me.grpInscripcionMercantil.Controls.Add(Me.dtpFechaInscripcion)
        Me.grpInscripcionMercantil.Controls.Add(Me.lblFechaInscripcion)
        Me.grpInscripcionMercantil.Controls.Add(Me.txtNotario)
        Me.grpInscripcionMercantil.Controls.Add(Me.lblLugar)
        Me.grpInscripcionMercantil.Controls.Add(Me.lblNotario)
        Me.grpInscripcionMercantil.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpInscripcionMercantil.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.grpInscripcionMercantil.Location = New System.Drawing.Point(16, 192)
        Me.grpInscripcionMercantil.Name = "grpInscripcionMercantil"
        Me.grpInscripcionMercantil.Size = New System.Drawing.Size(712, 184)
        Me.grpInscripcionMercantil.TabIndex = 28
        Me.grpInscripcionMercantil.TabStop = False
        Me.grpInscripcionMercantil.text = "Inscripción Mercantil"
        '
        'TextBoxProtocolo
        '
        Me.TextBoxProtocolo.AllowChangeColor = False
        Me.TextBoxProtocolo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxProtocolo.DecimalNumber = 0
        Me.TextBoxProtocolo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxProtocolo.Location = New System.Drawing.Point(152, 152)
        Me.TextBoxProtocolo.MaxLength = 20
        Me.TextBoxProtocolo.Name = "TextBoxProtocolo"
        Me.TextBoxProtocolo.NumberOfDecimalDigits = 2
        Me.TextBoxProtocolo.ResourceKeyForTooltip = Nothing
        Me.TextBoxProtocolo.Size = New System.Drawing.Size(112, 24)
        Me.TextBoxProtocolo.StoreDecimalNumber = True
        Me.TextBoxProtocolo.TabIndex = 5
        Me.TextBoxProtocolo.Text = ""
        '
        'WinLabelNumeroProtocolo
        '
        Me.WinLabelNumeroProtocolo.AllowChangeColor = False
        Me.WinLabelNumeroProtocolo.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelNumeroProtocolo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNumeroProtocolo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelNumeroProtocolo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelNumeroProtocolo.Location = New System.Drawing.Point(8, 152)
        Me.WinLabelNumeroProtocolo.Multiline = True
        Me.WinLabelNumeroProtocolo.Name = "WinLabelNumeroProtocolo"
        Me.WinLabelNumeroProtocolo.ReadOnly = True
        Me.WinLabelNumeroProtocolo.ResourceKeyForTooltip = Nothing
        Me.WinLabelNumeroProtocolo.Size = New System.Drawing.Size(136, 20)
        Me.WinLabelNumeroProtocolo.TabIndex = 21
        Me.WinLabelNumeroProtocolo.TabStop = False
        Me.WinLabelNumeroProtocolo.Text = "Nº Protocolo"
        '
        'cmbConcellos
        '
        Me.cmbConcellos.AllowChangeColor = False
        Me.cmbConcellos.AutoComplete = True
        Me.cmbConcellos.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.cmbConcellos.DisplayMember = Nothing
        Me.cmbConcellos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbConcellos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.cmbConcellos.Location = New System.Drawing.Point(152, 56)
        Me.cmbConcellos.Name = "cmbConcellos"
        Me.cmbConcellos.ResourceKeyForTooltip = Nothing
        Me.cmbConcellos.Size = New System.Drawing.Size(256, 24)
        Me.cmbConcellos.TabIndex = 2
        Me.cmbConcellos.ValueMember = Nothing
        '
        'dtpFechaEscrituras
        '
        Me.dtpFechaEscrituras.AllowChangeColor = False
        Me.dtpFechaEscrituras.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtpFechaEscrituras.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.dtpFechaEscrituras.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtpFechaEscrituras.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaEscrituras.Location = New System.Drawing.Point(152, 120)
        Me.dtpFechaEscrituras.Name = "dtpFechaEscrituras"
        Me.dtpFechaEscrituras.Size = New System.Drawing.Size(112, 24)
        Me.dtpFechaEscrituras.TabIndex = 4
        Me.dtpFechaEscrituras.Value = New Date(2008, 6, 30, 11, 34, 43, 103)
        '
        'lblFechaEscrituras
        '
        Me.lblFechaEscrituras.AllowChangeColor = False
        Me.lblFechaEscrituras.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblFechaEscrituras.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblFechaEscrituras.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblFechaEscrituras.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblFechaEscrituras.Location = New System.Drawing.Point(8, 120)
        Me.lblFechaEscrituras.Multiline = True
        Me.lblFechaEscrituras.Name = "lblFechaEscrituras"
        Me.lblFechaEscrituras.ReadOnly = True
        Me.lblFechaEscrituras.ResourceKeyForTooltip = Nothing
        Me.lblFechaEscrituras.Size = New System.Drawing.Size(136, 20)
        Me.lblFechaEscrituras.TabIndex = 7
        Me.lblFechaEscrituras.TabStop = False
        Me.lblFechaEscrituras.Text = "Fecha escrituras"
        '
        'dtpFechaInscripcion
        '
        Me.dtpFechaInscripcion.AllowChangeColor = False
        Me.dtpFechaInscripcion.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.dtpFechaInscripcion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtpFechaInscripcion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtpFechaInscripcion.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaInscripcion.Location = New System.Drawing.Point(152, 88)
        Me.dtpFechaInscripcion.Name = "dtpFechaInscripcion"
        Me.dtpFechaInscripcion.Size = New System.Drawing.Size(112, 24)
        Me.dtpFechaInscripcion.TabIndex = 3
        Me.dtpFechaInscripcion.Value = New Date(2008, 6, 30, 11, 34, 43, 118)
        '
        'lblFechaInscripcion
        '
        Me.lblFechaInscripcion.AllowChangeColor = False
        Me.lblFechaInscripcion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblFechaInscripcion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblFechaInscripcion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblFechaInscripcion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblFechaInscripcion.Location = New System.Drawing.Point(8, 88)
        Me.lblFechaInscripcion.Multiline = True
        Me.lblFechaInscripcion.Name = "lblFechaInscripcion"
        Me.lblFechaInscripcion.ReadOnly = True
        Me.lblFechaInscripcion.ResourceKeyForTooltip = Nothing
        Me.lblFechaInscripcion.Size = New System.Drawing.Size(136, 20)
        Me.lblFechaInscripcion.TabIndex = 8
        Me.lblFechaInscripcion.TabStop = False
        Me.lblFechaInscripcion.Text = "Fecha inscripción"
        '
        'txtNotario
        '
        Me.txtNotario.AllowChangeColor = False
        Me.txtNotario.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtNotario.DecimalNumber = 0
        Me.txtNotario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtNotario.Location = New System.Drawing.Point(152, 24)
        Me.txtNotario.Name = "txtNotario"
        Me.txtNotario.NumberOfDecimalDigits = 2
        Me.txtNotario.ResourceKeyForTooltip = Nothing
        Me.txtNotario.Size = New System.Drawing.Size(524, 24)
        Me.txtNotario.StoreDecimalNumber = False
        Me.txtNotario.TabIndex = 1
        Me.txtNotario.Text = ""
        '
        'lblLugar
        '
        Me.lblLugar.AllowChangeColor = False
        Me.lblLugar.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblLugar.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblLugar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblLugar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblLugar.Location = New System.Drawing.Point(8, 56)
        Me.lblLugar.Multiline = True
        Me.lblLugar.Name = "lblLugar"
        Me.lblLugar.ReadOnly = True
        Me.lblLugar.ResourceKeyForTooltip = Nothing
        Me.lblLugar.Size = New System.Drawing.Size(144, 20)
        Me.lblLugar.TabIndex = 9
        Me.lblLugar.TabStop = False
        Me.lblLugar.Text = "Lugar"
        '
        'lblNotario
        '
        Me.lblNotario.AllowChangeColor = False
        Me.lblNotario.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblNotario.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblNotario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblNotario.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblNotario.Location = New System.Drawing.Point(8, 24)
        Me.lblNotario.Multiline = True
        Me.lblNotario.Name = "lblNotario"
        Me.lblNotario.ReadOnly = True
        Me.lblNotario.ResourceKeyForTooltip = Nothing
        Me.lblNotario.Size = New System.Drawing.Size(120, 20)
        Me.lblNotario.TabIndex = 10
        Me.lblNotario.TabStop = False
        Me.lblNotario.Text = ""
        '
        'PanelRedondo2
        '
        Me.PanelRedondo2.AllowChangeColor = False
        Me.PanelRedondo2.BackColor = System.Drawing.Color.Transparent
        Me.PanelRedondo2.Controls.Add(Me.WinButtonCancelar)
        Me.PanelRedondo2.Controls.Add(Me.WinButtonAceptar)
        Me.PanelRedondo2.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelRedondo2.Location = New System.Drawing.Point(552, 384)
        Me.PanelRedondo2.Name = "PanelRedondo2"
        Me.PanelRedondo2.Size = New System.Drawing.Size(168, 38)
        Me.PanelRedondo2.TabIndex = 20
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(88, 8)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(72, 22)
        Me.WinButtonCancelar.TabIndex = 6
        Me.WinButtonCancelar.Text = "Cancelar"
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(8, 8)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(72, 22)
        Me.WinButtonAceptar.TabIndex = 5
        Me.WinButtonAceptar.Text = "Aceptar"
        '
        'grpDatosEliminacion
        '
        Me.grpDatosEliminacion.AllowChangeColor = False
        Me.grpDatosEliminacion.Controls.Add(Me.lblTipoBorrado)
        Me.grpDatosEliminacion.Controls.Add(Me.cmbTiposBorrado)
        Me.grpDatosEliminacion.Controls.Add(Me.PanelRedondo1)
        Me.grpDatosEliminacion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpDatosEliminacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.grpDatosEliminacion.Location = New System.Drawing.Point(16, 184)
        Me.grpDatosEliminacion.Name = "grpDatosEliminacion"
        Me.grpDatosEliminacion.Size = New System.Drawing.Size(712, 65)
        Me.grpDatosEliminacion.TabIndex = 33
        Me.grpDatosEliminacion.TabStop = False
        Me.grpDatosEliminacion.text = "Datos Eliminación Seguro"
        '
        'lblTipoBorrado
        '
        Me.lblTipoBorrado.AllowChangeColor = False
        Me.lblTipoBorrado.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblTipoBorrado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblTipoBorrado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblTipoBorrado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTipoBorrado.Location = New System.Drawing.Point(24, 24)
        Me.lblTipoBorrado.Multiline = True
        Me.lblTipoBorrado.Name = "lblTipoBorrado"
        Me.lblTipoBorrado.ReadOnly = True
        Me.lblTipoBorrado.ResourceKeyForTooltip = Nothing
        Me.lblTipoBorrado.Size = New System.Drawing.Size(115, 20)
        Me.lblTipoBorrado.TabIndex = 33
        Me.lblTipoBorrado.TabStop = False
        Me.lblTipoBorrado.Text = "Tipo de Borrado"
        '
        'cmbTiposBorrado
        '
        Me.cmbTiposBorrado.AllowChangeColor = False
        Me.cmbTiposBorrado.AutoComplete = False
        Me.cmbTiposBorrado.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.cmbTiposBorrado.DisplayMember = Nothing
        Me.cmbTiposBorrado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTiposBorrado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.cmbTiposBorrado.ItemHeight = 16
        Me.cmbTiposBorrado.Location = New System.Drawing.Point(144, 24)
        Me.cmbTiposBorrado.Name = "cmbTiposBorrado"
        Me.cmbTiposBorrado.ResourceKeyForTooltip = Nothing
        Me.cmbTiposBorrado.Size = New System.Drawing.Size(180, 24)
        Me.cmbTiposBorrado.TabIndex = 1
        Me.cmbTiposBorrado.ValueMember = Nothing
        '
        'PanelRedondo1
        '
        Me.PanelRedondo1.AllowChangeColor = False
        Me.PanelRedondo1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelRedondo1.BackColor = System.Drawing.Color.Transparent
        Me.PanelRedondo1.Controls.Add(Me.WinButtonCancelarEliminacion)
        Me.PanelRedondo1.Controls.Add(Me.WinButtonAceptarEliminacion)
        Me.PanelRedondo1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelRedondo1.Location = New System.Drawing.Point(536, 17)
        Me.PanelRedondo1.Name = "PanelRedondo1"
        Me.PanelRedondo1.Size = New System.Drawing.Size(168, 38)
        Me.PanelRedondo1.TabIndex = 6
        '
        'WinButtonCancelarEliminacion
        '
        Me.WinButtonCancelarEliminacion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelarEliminacion.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelarEliminacion.Location = New System.Drawing.Point(88, 8)
        Me.WinButtonCancelarEliminacion.Name = "WinButtonCancelarEliminacion"
        Me.WinButtonCancelarEliminacion.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelarEliminacion.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelarEliminacion.Size = New System.Drawing.Size(72, 22)
        Me.WinButtonCancelarEliminacion.TabIndex = 2
        Me.WinButtonCancelarEliminacion.Text = "Cancelar"
        '
        'WinButtonAceptarEliminacion
        '
        Me.WinButtonAceptarEliminacion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptarEliminacion.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptarEliminacion.Location = New System.Drawing.Point(8, 8)
        Me.WinButtonAceptarEliminacion.Name = "WinButtonAceptarEliminacion"
        Me.WinButtonAceptarEliminacion.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptarEliminacion.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptarEliminacion.Size = New System.Drawing.Size(72, 22)
        Me.WinButtonAceptarEliminacion.TabIndex = 1
        Me.WinButtonAceptarEliminacion.Text = "Aceptar"
        '
        'rbtEliminados
        '
        Me.rbtEliminados.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtEliminados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtEliminados.Location = New System.Drawing.Point(128, 152)
        Me.rbtEliminados.Name = "rbtEliminados"
        Me.rbtEliminados.ResourceKeyForTooltip = Nothing
        Me.rbtEliminados.Size = New System.Drawing.Size(88, 24)
        Me.rbtEliminados.TabIndex = 35
        Me.rbtEliminados.Text = "Eliminados"
        '
        'rbtVigentes
        '
        Me.rbtVigentes.Checked = True
        Me.rbtVigentes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtVigentes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtVigentes.Location = New System.Drawing.Point(16, 152)
        Me.rbtVigentes.Name = "rbtVigentes"
        Me.rbtVigentes.ResourceKeyForTooltip = Nothing
        Me.rbtVigentes.Size = New System.Drawing.Size(88, 24)
        Me.rbtVigentes.TabIndex = 34
        Me.rbtVigentes.TabStop = True
        Me.rbtVigentes.Text = "Vigentes"
        '
        'FormRegistroSociedad
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(768, 462)
        Me.Controls.Add(Me.rbtEliminados)
        Me.Controls.Add(Me.rbtVigentes)
        Me.Controls.Add(Me.grpDatosEliminacion)
        Me.Controls.Add(Me.lblRegistroMercantil)
        Me.Controls.Add(Me.grpInscripcionMercantil)
        Me.Controls.Add(Me.GridRegistro)
        Me.Controls.Add(Me.PanelRedondo2)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Name = "FormRegistroSociedad"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.SetChildIndex(Me.PanelRedondo2, 0)
        Me.Controls.SetChildIndex(Me.GridRegistro, 0)
        Me.Controls.SetChildIndex(Me.grpInscripcionMercantil, 0)
        Me.Controls.SetChildIndex(Me.lblRegistroMercantil, 0)
        Me.Controls.SetChildIndex(Me.grpDatosEliminacion, 0)
        Me.Controls.SetChildIndex(Me.rbtVigentes, 0)
        Me.Controls.SetChildIndex(Me.rbtEliminados, 0)
        CType(Me.GridRegistro, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpInscripcionMercantil.ResumeLayout(False)
        Me.PanelRedondo2.ResumeLayout(False)
        Me.grpDatosEliminacion.ResumeLayout(False)
        Me.PanelRedondo1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblRegistroMercantil As Gui.Forms.WinLabel
    Friend WithEvents ImageListIconos As System.Windows.Forms.ImageList
    Friend WithEvents grpInscripcionMercantil As Gui.Forms.WinGroupBox
    Friend WithEvents cmbConcellos As Gui.Forms.WinComboBox
    Friend WithEvents lblFechaEscrituras As Gui.Forms.WinLabel
    Friend WithEvents dtpFechaInscripcion As Gui.Forms.WinDateTimePicker
    Friend WithEvents lblFechaInscripcion As Gui.Forms.WinLabel
    Friend WithEvents txtNotario As Gui.Forms.WinTextBox
    Friend WithEvents lblLugar As Gui.Forms.WinLabel
    Friend WithEvents lblNotario As Gui.Forms.WinLabel
    Friend WithEvents grpDatosEliminacion As Gui.Forms.WinGroupBox
    Protected Friend WithEvents PanelRedondo1 As PanelRedondo
    Friend WithEvents rbtEliminados As Gui.Forms.WinRadioButton
    Friend WithEvents rbtVigentes As Gui.Forms.WinRadioButton
    Friend WithEvents GridRegistro As Gui.Forms.WinDataGrid
    Friend WithEvents dtpFechaEscrituras As Gui.Forms.WinDateTimePicker
    Protected Friend WithEvents WinButtonCancelarEliminacion As Gui.Forms.WinButton
    Protected Friend WithEvents WinButtonAceptarEliminacion As Gui.Forms.WinButton
    Protected Friend WithEvents PanelRedondo2 As PanelRedondo
    Protected Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Protected Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Friend WithEvents cmbTiposBorrado As Gui.Forms.WinComboBox
    Friend WithEvents lblTipoBorrado As Gui.Forms.WinLabel
    Friend WithEvents WinLabelNumeroProtocolo As Gui.Forms.WinLabel
    Protected Friend WithEvents TextBoxProtocolo As Gui.Forms.WinTextBox

End Class
