Imports Syncfusion.Windows.Forms.Grid
Imports Gui.Forms
Imports Gui
Imports Generic.Resources
Imports SolteVan.EvlaRex.Entidades

Partial Public Class FormSegurosSociedad
    Inherits Gui.Forms.WinForm

#Region " Windows Form Designer generated code "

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
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Friend WithEvents GridSeguros As Gui.Forms.WinDataGrid
    Friend WithEvents grpDatos As Gui.Forms.WinGroupBox
    Friend WithEvents grpDatosEliminacion As Gui.Forms.WinGroupBox
    Friend WithEvents lblSuma As Gui.Forms.WinLabel
    Friend WithEvents lblFechaInicial As Gui.Forms.WinLabel
    Friend WithEvents lblFechaFinal As Gui.Forms.WinLabel
    Friend WithEvents txtSuma As Gui.Forms.WinTextBox
    Friend WithEvents dtpFechaFinal As Gui.Forms.WinDateTimePicker
    Friend WithEvents dtpFechaInicial As Gui.Forms.WinDateTimePicker
    Protected Friend WithEvents WinRoundPanel1 As PanelRedondo
    Protected Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Protected Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Protected Friend WithEvents WinRoundPanel2 As PanelRedondo
    Protected Friend WithEvents WinButtonCancelarEliminacion As Gui.Forms.WinButton
    Protected Friend WithEvents WinButtonAceptarEliminacion As Gui.Forms.WinButton
    Friend WithEvents lblVigencia As Gui.Forms.WinLabel
    Friend WithEvents ToolTipBorrado As System.Windows.Forms.ToolTip
    Friend WithEvents lblCIFEliminacion As Gui.Forms.WinLabel
    Friend WithEvents txtCIFEliminacion As Gui.Forms.WinTextBox
    Friend WithEvents lblEuros As Gui.Forms.WinLabel
    Friend WithEvents rbtVigentes As Gui.Forms.WinRadioButton
    Friend WithEvents rbtEliminados As Gui.Forms.WinRadioButton
    Friend WithEvents PanelBusquedaSencilla As SolteVan.EvlaRex.PanelBusquedaSencilla
    Friend WithEvents UcDatosOrganismo1 As SolteVan.EvlaRex.Entidades.UCDatosOrganismo
    Friend WithEvents cmbTiposBorrado As Gui.Forms.WinComboBox
    Friend WithEvents lblTipoBorrado As Gui.Forms.WinLabel

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridSeguros = New Gui.Forms.WinDataGrid
        Me.grpDatos = New Gui.Forms.WinGroupBox
        Me.lblEuros = New Gui.Forms.WinLabel
        Me.lblVigencia = New Gui.Forms.WinLabel
        Me.dtpFechaInicial = New Gui.Forms.WinDateTimePicker
        Me.dtpFechaFinal = New Gui.Forms.WinDateTimePicker
        Me.txtSuma = New Gui.Forms.WinTextBox
        Me.lblFechaFinal = New Gui.Forms.WinLabel
        Me.lblFechaInicial = New Gui.Forms.WinLabel
        Me.lblSuma = New Gui.Forms.WinLabel
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo
        Me.WinButtonCancelar = New Gui.Forms.WinButton
        Me.WinButtonAceptar = New Gui.Forms.WinButton
        Me.grpDatosEliminacion = New Gui.Forms.WinGroupBox
        Me.txtCIFEliminacion = New Gui.Forms.WinTextBox
        Me.lblCIFEliminacion = New Gui.Forms.WinLabel
        Me.WinRoundPanel2 = New SolteVan.EvlaRex.PanelRedondo
        Me.WinButtonCancelarEliminacion = New Gui.Forms.WinButton
        Me.WinButtonAceptarEliminacion = New Gui.Forms.WinButton
        Me.cmbTiposBorrado = New Gui.Forms.WinComboBox
        Me.lblTipoBorrado = New Gui.Forms.WinLabel
        Me.ToolTipBorrado = New System.Windows.Forms.ToolTip(Me.components)
        Me.rbtVigentes = New Gui.Forms.WinRadioButton
        Me.rbtEliminados = New Gui.Forms.WinRadioButton
        Me.PanelBusquedaSencilla = New SolteVan.EvlaRex.PanelBusquedaSencilla
        Me.UcDatosOrganismo1 = New SolteVan.EvlaRex.Entidades.UCDatosOrganismo
        CType(Me.GridSeguros, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDatos.SuspendLayout()
        Me.WinRoundPanel1.SuspendLayout()
        Me.grpDatosEliminacion.SuspendLayout()
        Me.WinRoundPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridSeguros
        '
        Me.GridSeguros.AllowDragSelectedCols = True
        Me.GridSeguros.AllowResizeToFit = False
        Me.GridSeguros.AllowSelection = CType(207, Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.GridSeguros.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridSeguros.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridSeguros.EnableAddNew = False
        Me.GridSeguros.EnableEdit = False
        Me.GridSeguros.EnableRemove = False
        Me.GridSeguros.ExtendedTextColumns = Nothing
        Me.GridSeguros.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridSeguros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridSeguros.Location = New System.Drawing.Point(16, 16)
        Me.GridSeguros.Name = "GridSeguros"
        Me.GridSeguros.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridSeguros.ResourceKeyForTooltip = Nothing
        Me.GridSeguros.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridSeguros.ShowHandCursor = False
        Me.GridSeguros.ShowPopUpForText = False
        Me.GridSeguros.Size = New System.Drawing.Size(720, 184)
        Me.GridSeguros.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridSeguros.TabIndex = 1
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridSeguros.TableStyle = GridStyleInfo1
        Me.GridSeguros.ThemesEnabled = True
        '
        'grpDatos
        '
        Me.grpDatos.AllowChangeColor = False
        Me.grpDatos.Controls.Add(Me.lblEuros)
        Me.grpDatos.Controls.Add(Me.lblVigencia)
        Me.grpDatos.Controls.Add(Me.dtpFechaInicial)
        Me.grpDatos.Controls.Add(Me.dtpFechaFinal)
        Me.grpDatos.Controls.Add(Me.txtSuma)
        Me.grpDatos.Controls.Add(Me.lblFechaFinal)
        Me.grpDatos.Controls.Add(Me.lblFechaInicial)
        Me.grpDatos.Controls.Add(Me.lblSuma)
        Me.grpDatos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpDatos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.grpDatos.Location = New System.Drawing.Point(16, 448)
        Me.grpDatos.Name = "grpDatos"
        Me.grpDatos.Size = New System.Drawing.Size(715, 96)
        Me.grpDatos.TabIndex = 32
        Me.grpDatos.TabStop = False
        Me.grpDatos.text = "Datos Seguro"
        Me.grpDatos.Visible = False
        '
        'lblEuros
        '
        Me.lblEuros.AllowChangeColor = False
        Me.lblEuros.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblEuros.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblEuros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblEuros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblEuros.Location = New System.Drawing.Point(234, 34)
        Me.lblEuros.Multiline = True
        Me.lblEuros.Name = "lblEuros"
        Me.lblEuros.ReadOnly = True
        Me.lblEuros.ResourceKeyForTooltip = Nothing
        Me.lblEuros.Size = New System.Drawing.Size(16, 20)
        Me.lblEuros.TabIndex = 8
        Me.lblEuros.TabStop = False
        Me.lblEuros.Text = "€"
        '
        'lblVigencia
        '
        Me.lblVigencia.AllowChangeColor = False
        Me.lblVigencia.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblVigencia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblVigencia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblVigencia.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblVigencia.Location = New System.Drawing.Point(376, 32)
        Me.lblVigencia.Multiline = True
        Me.lblVigencia.Name = "lblVigencia"
        Me.lblVigencia.ReadOnly = True
        Me.lblVigencia.ResourceKeyForTooltip = Nothing
        Me.lblVigencia.Size = New System.Drawing.Size(128, 20)
        Me.lblVigencia.TabIndex = 7
        Me.lblVigencia.TabStop = False
        Me.lblVigencia.Text = "Vigencia del seguro"
        '
        'dtpFechaInicial
        '
        Me.dtpFechaInicial.AllowChangeColor = False
        Me.dtpFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.dtpFechaInicial.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtpFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtpFechaInicial.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaInicial.Location = New System.Drawing.Point(592, 32)
        Me.dtpFechaInicial.Name = "dtpFechaInicial"
        Me.dtpFechaInicial.Size = New System.Drawing.Size(112, 24)
        Me.dtpFechaInicial.TabIndex = 4
        '
        'dtpFechaFinal
        '
        Me.dtpFechaFinal.AllowChangeColor = False
        Me.dtpFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.dtpFechaFinal.Checked = False
        Me.dtpFechaFinal.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtpFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtpFechaFinal.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaFinal.Location = New System.Drawing.Point(592, 64)
        Me.dtpFechaFinal.Name = "dtpFechaFinal"
        Me.dtpFechaFinal.ShowCheckBox = True
        Me.dtpFechaFinal.Size = New System.Drawing.Size(112, 24)
        Me.dtpFechaFinal.TabIndex = 5
        '
        'txtSuma
        '
        Me.txtSuma.AllowChangeColor = False
        Me.txtSuma.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtSuma.DecimalNumber = 0.0R
        Me.txtSuma.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtSuma.Location = New System.Drawing.Point(128, 32)
        Me.txtSuma.Name = "txtSuma"
        Me.txtSuma.NumberOfDecimalDigits = 2
        Me.txtSuma.ResourceKeyForTooltip = Nothing
        Me.txtSuma.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.txtSuma.Size = New System.Drawing.Size(104, 24)
        Me.txtSuma.StoreDecimalNumber = True
        Me.txtSuma.TabIndex = 3
        Me.txtSuma.Text = ""
        '
        'lblFechaFinal
        '
        Me.lblFechaFinal.AllowChangeColor = False
        Me.lblFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblFechaFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblFechaFinal.Location = New System.Drawing.Point(512, 64)
        Me.lblFechaFinal.Multiline = True
        Me.lblFechaFinal.Name = "lblFechaFinal"
        Me.lblFechaFinal.ReadOnly = True
        Me.lblFechaFinal.ResourceKeyForTooltip = Nothing
        Me.lblFechaFinal.Size = New System.Drawing.Size(80, 20)
        Me.lblFechaFinal.TabIndex = 4
        Me.lblFechaFinal.TabStop = False
        Me.lblFechaFinal.Text = "Fecha final"
        '
        'lblFechaInicial
        '
        Me.lblFechaInicial.AllowChangeColor = False
        Me.lblFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblFechaInicial.Location = New System.Drawing.Point(512, 32)
        Me.lblFechaInicial.Multiline = True
        Me.lblFechaInicial.Name = "lblFechaInicial"
        Me.lblFechaInicial.ReadOnly = True
        Me.lblFechaInicial.ResourceKeyForTooltip = Nothing
        Me.lblFechaInicial.Size = New System.Drawing.Size(80, 20)
        Me.lblFechaInicial.TabIndex = 3
        Me.lblFechaInicial.TabStop = False
        Me.lblFechaInicial.Text = "Fecha inicial"
        '
        'lblSuma
        '
        Me.lblSuma.AllowChangeColor = False
        Me.lblSuma.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblSuma.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblSuma.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblSuma.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblSuma.Location = New System.Drawing.Point(16, 32)
        Me.lblSuma.Multiline = True
        Me.lblSuma.Name = "lblSuma"
        Me.lblSuma.ReadOnly = True
        Me.lblSuma.ResourceKeyForTooltip = Nothing
        Me.lblSuma.Size = New System.Drawing.Size(112, 20)
        Me.lblSuma.TabIndex = 2
        Me.lblSuma.TabStop = False
        Me.lblSuma.Text = "Suma"
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonAceptar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(552, 552)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(168, 38)
        Me.WinRoundPanel1.TabIndex = 6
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
        Me.WinButtonCancelar.TabIndex = 2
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
        Me.WinButtonAceptar.TabIndex = 1
        Me.WinButtonAceptar.Text = "Aceptar"
        '
        'grpDatosEliminacion
        '
        Me.grpDatosEliminacion.AllowChangeColor = False
        Me.grpDatosEliminacion.Controls.Add(Me.txtCIFEliminacion)
        Me.grpDatosEliminacion.Controls.Add(Me.lblCIFEliminacion)
        Me.grpDatosEliminacion.Controls.Add(Me.WinRoundPanel2)
        Me.grpDatosEliminacion.Controls.Add(Me.cmbTiposBorrado)
        Me.grpDatosEliminacion.Controls.Add(Me.lblTipoBorrado)
        Me.grpDatosEliminacion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpDatosEliminacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.grpDatosEliminacion.Location = New System.Drawing.Point(16, 240)
        Me.grpDatosEliminacion.Name = "grpDatosEliminacion"
        Me.grpDatosEliminacion.Size = New System.Drawing.Size(658, 104)
        Me.grpDatosEliminacion.TabIndex = 2
        Me.grpDatosEliminacion.TabStop = False
        Me.grpDatosEliminacion.text = "Datos Eliminación Seguro"
        '
        'txtCIFEliminacion
        '
        Me.txtCIFEliminacion.AllowChangeColor = False
        Me.txtCIFEliminacion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtCIFEliminacion.DecimalNumber = 0.0R
        Me.txtCIFEliminacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtCIFEliminacion.Location = New System.Drawing.Point(96, 32)
        Me.txtCIFEliminacion.Name = "txtCIFEliminacion"
        Me.txtCIFEliminacion.NumberOfDecimalDigits = 2
        Me.txtCIFEliminacion.ResourceKeyForTooltip = Nothing
        Me.txtCIFEliminacion.Size = New System.Drawing.Size(552, 24)
        Me.txtCIFEliminacion.StoreDecimalNumber = False
        Me.txtCIFEliminacion.TabIndex = 12
        Me.txtCIFEliminacion.Text = ""
        '
        'lblCIFEliminacion
        '
        Me.lblCIFEliminacion.AllowChangeColor = False
        Me.lblCIFEliminacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblCIFEliminacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblCIFEliminacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblCIFEliminacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblCIFEliminacion.Location = New System.Drawing.Point(24, 32)
        Me.lblCIFEliminacion.Multiline = True
        Me.lblCIFEliminacion.Name = "lblCIFEliminacion"
        Me.lblCIFEliminacion.ReadOnly = True
        Me.lblCIFEliminacion.ResourceKeyForTooltip = Nothing
        Me.lblCIFEliminacion.Size = New System.Drawing.Size(64, 16)
        Me.lblCIFEliminacion.TabIndex = 11
        Me.lblCIFEliminacion.TabStop = False
        Me.lblCIFEliminacion.Text = "Compañía"
        '
        'WinRoundPanel2
        '
        Me.WinRoundPanel2.AllowChangeColor = False
        Me.WinRoundPanel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel2.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel2.Controls.Add(Me.WinButtonCancelarEliminacion)
        Me.WinRoundPanel2.Controls.Add(Me.WinButtonAceptarEliminacion)
        Me.WinRoundPanel2.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel2.Location = New System.Drawing.Point(456, 56)
        Me.WinRoundPanel2.Name = "WinRoundPanel2"
        Me.WinRoundPanel2.Size = New System.Drawing.Size(184, 38)
        Me.WinRoundPanel2.TabIndex = 6
        '
        'WinButtonCancelarEliminacion
        '
        Me.WinButtonCancelarEliminacion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelarEliminacion.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelarEliminacion.Location = New System.Drawing.Point(96, 8)
        Me.WinButtonCancelarEliminacion.Name = "WinButtonCancelarEliminacion"
        Me.WinButtonCancelarEliminacion.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelarEliminacion.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelarEliminacion.Size = New System.Drawing.Size(80, 22)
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
        Me.WinButtonAceptarEliminacion.Size = New System.Drawing.Size(80, 22)
        Me.WinButtonAceptarEliminacion.TabIndex = 1
        Me.WinButtonAceptarEliminacion.Text = "Aceptar"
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
        Me.cmbTiposBorrado.Location = New System.Drawing.Point(144, 68)
        Me.cmbTiposBorrado.Name = "cmbTiposBorrado"
        Me.cmbTiposBorrado.ResourceKeyForTooltip = Nothing
        Me.cmbTiposBorrado.Size = New System.Drawing.Size(180, 24)
        Me.cmbTiposBorrado.TabIndex = 1
        Me.cmbTiposBorrado.ValueMember = Nothing
        '
        'lblTipoBorrado
        '
        Me.lblTipoBorrado.AllowChangeColor = False
        Me.lblTipoBorrado.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblTipoBorrado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblTipoBorrado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblTipoBorrado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTipoBorrado.Location = New System.Drawing.Point(24, 68)
        Me.lblTipoBorrado.Multiline = True
        Me.lblTipoBorrado.Name = "lblTipoBorrado"
        Me.lblTipoBorrado.ReadOnly = True
        Me.lblTipoBorrado.ResourceKeyForTooltip = Nothing
        Me.lblTipoBorrado.Size = New System.Drawing.Size(120, 20)
        Me.lblTipoBorrado.TabIndex = 33
        Me.lblTipoBorrado.TabStop = False
        Me.lblTipoBorrado.Text = "Tipo de Borrado"
        '
        'rbtVigentes
        '
        Me.rbtVigentes.Checked = True
        Me.rbtVigentes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtVigentes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtVigentes.Location = New System.Drawing.Point(16, 208)
        Me.rbtVigentes.Name = "rbtVigentes"
        Me.rbtVigentes.ResourceKeyForTooltip = Nothing
        Me.rbtVigentes.Size = New System.Drawing.Size(88, 24)
        Me.rbtVigentes.TabIndex = 3
        Me.rbtVigentes.TabStop = True
        Me.rbtVigentes.Text = "Vigentes"
        '
        'rbtEliminados
        '
        Me.rbtEliminados.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtEliminados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtEliminados.Location = New System.Drawing.Point(128, 208)
        Me.rbtEliminados.Name = "rbtEliminados"
        Me.rbtEliminados.ResourceKeyForTooltip = Nothing
        Me.rbtEliminados.Size = New System.Drawing.Size(88, 24)
        Me.rbtEliminados.TabIndex = 4
        Me.rbtEliminados.Text = "Eliminados"
        '
        'PanelBusquedaSencilla
        '
        Me.PanelBusquedaSencilla.AllowChangeColor = False
        Me.PanelBusquedaSencilla.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.PanelBusquedaSencilla.FiltroAdicional = Nothing
        Me.PanelBusquedaSencilla.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelBusquedaSencilla.HabilitaRetornoParaBuscar = False
        Me.PanelBusquedaSencilla.Location = New System.Drawing.Point(8, 240)
        Me.PanelBusquedaSencilla.Name = "PanelBusquedaSencilla"
        Me.PanelBusquedaSencilla.Paginar = True
        Me.PanelBusquedaSencilla.ResultadosPorPagina = 25
        Me.PanelBusquedaSencilla.Size = New System.Drawing.Size(730, 64)
        Me.PanelBusquedaSencilla.TabIndex = 30
        '
        'UcDatosOrganismo1
        '
        Me.UcDatosOrganismo1.AllowChangeColor = False
        Me.UcDatosOrganismo1.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.UcDatosOrganismo1.Location = New System.Drawing.Point(16, 304)
        Me.UcDatosOrganismo1.Name = "UcDatosOrganismo1"
        Me.UcDatosOrganismo1.Size = New System.Drawing.Size(715, 144)
        Me.UcDatosOrganismo1.TabIndex = 31
        '
        'FormSegurosSociedad
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(824, 686)
        Me.Controls.Add(Me.UcDatosOrganismo1)
        Me.Controls.Add(Me.PanelBusquedaSencilla)
        Me.Controls.Add(Me.rbtEliminados)
        Me.Controls.Add(Me.rbtVigentes)
        Me.Controls.Add(Me.grpDatosEliminacion)
        Me.Controls.Add(Me.grpDatos)
        Me.Controls.Add(Me.GridSeguros)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Name = "FormSegurosSociedad"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.GridSeguros, 0)
        Me.Controls.SetChildIndex(Me.grpDatos, 0)
        Me.Controls.SetChildIndex(Me.grpDatosEliminacion, 0)
        Me.Controls.SetChildIndex(Me.rbtVigentes, 0)
        Me.Controls.SetChildIndex(Me.rbtEliminados, 0)
        Me.Controls.SetChildIndex(Me.PanelBusquedaSencilla, 0)
        Me.Controls.SetChildIndex(Me.UcDatosOrganismo1, 0)
        CType(Me.GridSeguros, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDatos.ResumeLayout(False)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.grpDatosEliminacion.ResumeLayout(False)
        Me.WinRoundPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
