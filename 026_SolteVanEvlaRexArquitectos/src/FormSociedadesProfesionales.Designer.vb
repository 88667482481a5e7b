Imports System.Windows.Forms
Imports System
Imports System.Drawing

Imports Gui
Imports Gui.Forms

Partial Public Class FormSociedadesProfesionales
    Inherits Gui.Forms.WinForm

#Region " Windows Form Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridStyleInfo2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridStyleInfo3 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.butonCancelar = New Gui.Forms.WinButton
        Me.butonGuardar = New Gui.Forms.WinButton
        Me.butonBuscarColegiado = New Gui.Forms.WinButton
        Me.butonAgregar = New Gui.Forms.WinButton
        Me.GridSociedades = New Gui.Forms.WinDataGrid
        Me.WinRoundPanel3 = New SolteVan.EvlaRex.PanelRedondo
        Me.btRejectChanges = New Gui.Forms.WinButton
        Me.btSave = New Gui.Forms.WinButton
        Me.btCancel = New Gui.Forms.WinButton
        Me.TextBoxProfesion = New Gui.Forms.WinTextBox
        Me.Labelprofesion = New Gui.Forms.WinLabel
        Me.PanelAceptarProfesional = New Gui.Forms.WinRoundPanel
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonAceptarProfesional = New Gui.Forms.WinButton
        Me.PanelBusquedaSencilla = New SolteVan.EvlaRex.PanelBusquedaSencilla
        Me.NUpDownPorcentaje = New Gui.Forms.WinNumericUpDown
        Me.labelPorcentaje = New Gui.Forms.WinLabel
        Me.labelFechaInicial = New Gui.Forms.WinLabel
        Me.checkBoxAdmin = New Gui.Forms.WinCheckBox
        Me.labelColegio = New Gui.Forms.WinLabel
        Me.textboxColegio = New Gui.Forms.WinTextBox
        Me.textBoxNumColegiado = New Gui.Forms.WinTextBox
        Me.labelNumCol = New Gui.Forms.WinLabel
        Me.dtPickerFechaInicio = New Gui.Forms.WinDateTimePicker
        Me.groupboxSociedades = New Gui.Forms.WinGroupBox
        Me.labelMotivo = New Gui.Forms.WinLabel
        Me.comboBoxMotivo = New Gui.Forms.WinComboBox
        Me.LabelDuracionSociedad = New Gui.Forms.WinLabel
        Me.labelFechaFinalSociedad = New Gui.Forms.WinLabel
        Me.dtPickerFechaFinalSoc = New Gui.Forms.WinDateTimePicker
        Me.dtPickerFechaInicialSoc = New Gui.Forms.WinDateTimePicker
        Me.labelFechaInicialSociedad = New Gui.Forms.WinLabel
        Me.TextBoxActividad = New Gui.Forms.WinTextBox
        Me.LabelActividad = New Gui.Forms.WinLabel
        Me.TextBoxPatrimonio = New Gui.Forms.WinTextBox
        Me.labelPatrimonio = New Gui.Forms.WinLabel
        Me.gridHistorialCaracteristicas = New Gui.Forms.WinDataGrid
        Me.PanelAceptarSociedad = New Gui.Forms.WinRoundPanel
        Me.buttonAceptarDatosSociedad = New Gui.Forms.WinButton
        Me.buttonCancelDatosSociedad = New Gui.Forms.WinButton
        Me.labelDuracionRepresentacion = New Gui.Forms.WinLabel
        Me.labelFechaFinalRepresentacion = New Gui.Forms.WinLabel
        Me.dtTimePickerFechaFinRep = New Gui.Forms.WinDateTimePicker
        Me.dtTimePickerFechaInicioRep = New Gui.Forms.WinDateTimePicker
        Me.labelFechaInicialRepresentacion = New Gui.Forms.WinLabel
        Me.gridHistorialMiembros = New Gui.Forms.WinDataGrid
        Me.groupboxdatosmiembro = New Gui.Forms.WinGroupBox
        Me.checkboxArquitecto = New Gui.Forms.WinCheckBox
        Me.checkBoxProfesional = New Gui.Forms.WinCheckBox
        Me.UcDatosPersona = New SolteVan.EvlaRex.Entidades.UCDatosPersona
        Me.rbtEliminados = New Gui.Forms.WinRadioButton
        Me.rbtVigentes = New Gui.Forms.WinRadioButton
        Me.checkboxHistorico = New Gui.Forms.WinCheckBox
        Me.lblEuros = New Gui.Forms.WinLabel
        CType(Me.GridSociedades, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WinRoundPanel3.SuspendLayout()
        Me.PanelAceptarProfesional.SuspendLayout()
        CType(Me.NUpDownPorcentaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupboxSociedades.SuspendLayout()
        CType(Me.gridHistorialCaracteristicas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelAceptarSociedad.SuspendLayout()
        CType(Me.gridHistorialMiembros, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupboxdatosmiembro.SuspendLayout()
        Me.SuspendLayout()
        '
        'butonCancelar
        '
        Me.butonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.butonCancelar.Location = New System.Drawing.Point(632, 232)
        Me.butonCancelar.Name = "butonCancelar"
        Me.butonCancelar.ResourceKeyForBgImage = Nothing
        Me.butonCancelar.ResourceKeyForTooltip = Nothing
        Me.butonCancelar.Size = New System.Drawing.Size(75, 22)
        Me.butonCancelar.TabIndex = 3
        Me.butonCancelar.Text = "Cerrar (c)"
        '
        'butonGuardar
        '
        Me.butonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.butonGuardar.Location = New System.Drawing.Point(552, 232)
        Me.butonGuardar.Name = "butonGuardar"
        Me.butonGuardar.ResourceKeyForBgImage = Nothing
        Me.butonGuardar.ResourceKeyForTooltip = Nothing
        Me.butonGuardar.Size = New System.Drawing.Size(75, 22)
        Me.butonGuardar.TabIndex = 2
        Me.butonGuardar.Text = "Guardar (c)"
        '
        'butonBuscarColegiado
        '
        Me.butonBuscarColegiado.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.butonBuscarColegiado.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butonBuscarColegiado.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.butonBuscarColegiado.Location = New System.Drawing.Point(16, 216)
        Me.butonBuscarColegiado.Name = "butonBuscarColegiado"
        Me.butonBuscarColegiado.ResourceKeyForBgImage = Nothing
        Me.butonBuscarColegiado.ResourceKeyForTooltip = Nothing
        Me.butonBuscarColegiado.Size = New System.Drawing.Size(176, 24)
        Me.butonBuscarColegiado.TabIndex = 1
        Me.butonBuscarColegiado.Text = "Buscar Colegiado (c)"
        '
        'butonAgregar
        '
        Me.butonAgregar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butonAgregar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.butonAgregar.Location = New System.Drawing.Point(0, 0)
        Me.butonAgregar.Name = "butonAgregar"
        Me.butonAgregar.ResourceKeyForBgImage = Nothing
        Me.butonAgregar.ResourceKeyForTooltip = Nothing
        Me.butonAgregar.Size = New System.Drawing.Size(75, 22)
        Me.butonAgregar.TabIndex = 0
        '
        'GridSociedades
        '
        Me.GridSociedades.AllowDragSelectedCols = True
        Me.GridSociedades.AllowResizeToFit = False
        Me.GridSociedades.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridSociedades.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridSociedades.ExtendedTextColumns = Nothing
        Me.GridSociedades.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridSociedades.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridSociedades.Location = New System.Drawing.Point(8, 16)
        Me.GridSociedades.Name = "GridSociedades"
        Me.GridSociedades.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridSociedades.ResourceKeyForTooltip = Nothing
        Me.GridSociedades.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideSelect
        Me.GridSociedades.ShowHandCursor = False
        Me.GridSociedades.ShowPopUpForText = False
        Me.GridSociedades.Size = New System.Drawing.Size(784, 160)
        Me.GridSociedades.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridSociedades.TabIndex = 0
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridSociedades.TableStyle = GridStyleInfo1
        Me.GridSociedades.Text = "Sociedades"
        Me.GridSociedades.ThemesEnabled = True
        '
        'WinRoundPanel3
        '
        Me.WinRoundPanel3.AllowChangeColor = False
        Me.WinRoundPanel3.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel3.Controls.Add(Me.btRejectChanges)
        Me.WinRoundPanel3.Controls.Add(Me.btSave)
        Me.WinRoundPanel3.Controls.Add(Me.btCancel)
        Me.WinRoundPanel3.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel3.Location = New System.Drawing.Point(704, 184)
        Me.WinRoundPanel3.Name = "WinRoundPanel3"
        Me.WinRoundPanel3.Size = New System.Drawing.Size(80, 36)
        Me.WinRoundPanel3.TabIndex = 1
        '
        'btRejectChanges
        '
        Me.btRejectChanges.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btRejectChanges.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btRejectChanges.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btRejectChanges.Location = New System.Drawing.Point(-200, 8)
        Me.btRejectChanges.Name = "btRejectChanges"
        Me.btRejectChanges.ResourceKeyForBgImage = Nothing
        Me.btRejectChanges.ResourceKeyForTooltip = Nothing
        Me.btRejectChanges.Size = New System.Drawing.Size(147, 21)
        Me.btRejectChanges.TabIndex = 2
        Me.btRejectChanges.Text = "RejectChanges"
        Me.btRejectChanges.Visible = False
        '
        'btSave
        '
        Me.btSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btSave.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btSave.Location = New System.Drawing.Point(8, 8)
        Me.btSave.Name = "btSave"
        Me.btSave.ResourceKeyForBgImage = Nothing
        Me.btSave.ResourceKeyForTooltip = Nothing
        Me.btSave.Size = New System.Drawing.Size(64, 22)
        Me.btSave.TabIndex = 2
        Me.btSave.Text = "Save"
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btCancel.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btCancel.Location = New System.Drawing.Point(8, 8)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.ResourceKeyForBgImage = Nothing
        Me.btCancel.ResourceKeyForTooltip = Nothing
        Me.btCancel.Size = New System.Drawing.Size(64, 22)
        Me.btCancel.TabIndex = 3
        Me.btCancel.Text = "Cancel"
        '
        'TextBoxProfesion
        '
        Me.TextBoxProfesion.AllowChangeColor = False
        Me.TextBoxProfesion.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.TextBoxProfesion.DecimalNumber = CType(0, Double)
        Me.TextBoxProfesion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxProfesion.Location = New System.Drawing.Point(96, 50)
        Me.TextBoxProfesion.MaxLength = 255
        Me.TextBoxProfesion.Name = "TextBoxProfesion"
        Me.TextBoxProfesion.NumberOfDecimalDigits = 2
        Me.TextBoxProfesion.ResourceKeyForTooltip = Nothing
        Me.TextBoxProfesion.Size = New System.Drawing.Size(232, 24)
        Me.TextBoxProfesion.StoreDecimalNumber = False
        Me.TextBoxProfesion.TabIndex = 18
        Me.TextBoxProfesion.Text = ""
        '
        'Labelprofesion
        '
        Me.Labelprofesion.AllowChangeColor = False
        Me.Labelprofesion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Labelprofesion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labelprofesion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labelprofesion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labelprofesion.Location = New System.Drawing.Point(16, 54)
        Me.Labelprofesion.Multiline = True
        Me.Labelprofesion.Name = "Labelprofesion"
        Me.Labelprofesion.ReadOnly = True
        Me.Labelprofesion.ResourceKeyForTooltip = Nothing
        Me.Labelprofesion.Size = New System.Drawing.Size(72, 20)
        Me.Labelprofesion.TabIndex = 28
        Me.Labelprofesion.TabStop = False
        Me.Labelprofesion.Text = "Profesión:"
        '
        'PanelAceptarProfesional
        '
        Me.PanelAceptarProfesional.AllowChangeColor = False
        Me.PanelAceptarProfesional.BackColor = System.Drawing.Color.Transparent
        Me.PanelAceptarProfesional.Controls.Add(Me.buttonCancelar)
        Me.PanelAceptarProfesional.Controls.Add(Me.buttonAceptarProfesional)
        Me.PanelAceptarProfesional.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelAceptarProfesional.Location = New System.Drawing.Point(616, 560)
        Me.PanelAceptarProfesional.Name = "PanelAceptarProfesional"
        Me.PanelAceptarProfesional.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.PanelAceptarProfesional.Size = New System.Drawing.Size(168, 38)
        Me.PanelAceptarProfesional.TabIndex = 23
        '
        'buttonCancelar
        '
        Me.buttonCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(88, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(72, 22)
        Me.buttonCancelar.TabIndex = 25
        Me.buttonCancelar.Text = "Cancel"
        '
        'buttonAceptarProfesional
        '
        Me.buttonAceptarProfesional.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptarProfesional.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAceptarProfesional.Location = New System.Drawing.Point(8, 8)
        Me.buttonAceptarProfesional.Name = "buttonAceptarProfesional"
        Me.buttonAceptarProfesional.ResourceKeyForBgImage = Nothing
        Me.buttonAceptarProfesional.ResourceKeyForTooltip = Nothing
        Me.buttonAceptarProfesional.Size = New System.Drawing.Size(72, 22)
        Me.buttonAceptarProfesional.TabIndex = 24
        Me.buttonAceptarProfesional.Text = "Aceptar"
        '
        'PanelBusquedaSencilla
        '
        Me.PanelBusquedaSencilla.AllowChangeColor = False
        Me.PanelBusquedaSencilla.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.PanelBusquedaSencilla.FiltroAdicional = Nothing
        Me.PanelBusquedaSencilla.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelBusquedaSencilla.HabilitaRetornoParaBuscar = False
        Me.PanelBusquedaSencilla.Location = New System.Drawing.Point(8, 226)
        Me.PanelBusquedaSencilla.Name = "PanelBusquedaSencilla"
        Me.PanelBusquedaSencilla.Paginar = True
        Me.PanelBusquedaSencilla.ResultadosPorPagina = 25
        Me.PanelBusquedaSencilla.Size = New System.Drawing.Size(788, 54)
        Me.PanelBusquedaSencilla.TabIndex = 11
        Me.PanelBusquedaSencilla.TabStop = True
        '
        'NUpDownPorcentaje
        '
        Me.NUpDownPorcentaje.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.NUpDownPorcentaje.CurrentEditionMode = Gui.EditionModes.None
        Me.NUpDownPorcentaje.DecimalPlaces = 2
        Me.NUpDownPorcentaje.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.NUpDownPorcentaje.Location = New System.Drawing.Point(272, 24)
        Me.NUpDownPorcentaje.Maximum = New Decimal(New Integer() {100000000, 0, 0, 0})
        Me.NUpDownPorcentaje.Name = "NUpDownPorcentaje"
        Me.NUpDownPorcentaje.ResourceKeyForTooltip = Nothing
        Me.NUpDownPorcentaje.Size = New System.Drawing.Size(56, 24)
        Me.NUpDownPorcentaje.TabIndex = 14
        '
        'labelPorcentaje
        '
        Me.labelPorcentaje.AllowChangeColor = False
        Me.labelPorcentaje.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelPorcentaje.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPorcentaje.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPorcentaje.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPorcentaje.Location = New System.Drawing.Point(200, 24)
        Me.labelPorcentaje.Multiline = True
        Me.labelPorcentaje.Name = "labelPorcentaje"
        Me.labelPorcentaje.ReadOnly = True
        Me.labelPorcentaje.ResourceKeyForTooltip = Nothing
        Me.labelPorcentaje.Size = New System.Drawing.Size(72, 20)
        Me.labelPorcentaje.TabIndex = 32
        Me.labelPorcentaje.TabStop = False
        Me.labelPorcentaje.Text = "Porcentaje"
        '
        'labelFechaInicial
        '
        Me.labelFechaInicial.AllowChangeColor = False
        Me.labelFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaInicial.Location = New System.Drawing.Point(16, 24)
        Me.labelFechaInicial.Multiline = True
        Me.labelFechaInicial.Name = "labelFechaInicial"
        Me.labelFechaInicial.ReadOnly = True
        Me.labelFechaInicial.ResourceKeyForTooltip = Nothing
        Me.labelFechaInicial.Size = New System.Drawing.Size(80, 20)
        Me.labelFechaInicial.TabIndex = 35
        Me.labelFechaInicial.TabStop = False
        Me.labelFechaInicial.Text = "Fecha Inicial"
        '
        'checkBoxAdmin
        '
        Me.checkBoxAdmin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxAdmin.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkBoxAdmin.Location = New System.Drawing.Point(512, 24)
        Me.checkBoxAdmin.Name = "checkBoxAdmin"
        Me.checkBoxAdmin.ResourceKeyForTooltip = Nothing
        Me.checkBoxAdmin.Size = New System.Drawing.Size(104, 20)
        Me.checkBoxAdmin.TabIndex = 17
        Me.checkBoxAdmin.Text = "Administrador"
        Me.checkBoxAdmin.Visible = False
        '
        'labelColegio
        '
        Me.labelColegio.AllowChangeColor = False
        Me.labelColegio.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelColegio.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelColegio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColegio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColegio.Location = New System.Drawing.Point(16, 78)
        Me.labelColegio.Multiline = True
        Me.labelColegio.Name = "labelColegio"
        Me.labelColegio.ReadOnly = True
        Me.labelColegio.ResourceKeyForTooltip = Nothing
        Me.labelColegio.Size = New System.Drawing.Size(80, 20)
        Me.labelColegio.TabIndex = 278
        Me.labelColegio.TabStop = False
        Me.labelColegio.Text = "Colegio:"
        '
        'textboxColegio
        '
        Me.textboxColegio.AllowChangeColor = False
        Me.textboxColegio.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.textboxColegio.DecimalNumber = CType(0, Double)
        Me.textboxColegio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxColegio.Location = New System.Drawing.Point(96, 76)
        Me.textboxColegio.MaxLength = 50
        Me.textboxColegio.Name = "textboxColegio"
        Me.textboxColegio.NumberOfDecimalDigits = 2
        Me.textboxColegio.ResourceKeyForTooltip = Nothing
        Me.textboxColegio.Size = New System.Drawing.Size(232, 24)
        Me.textboxColegio.StoreDecimalNumber = False
        Me.textboxColegio.TabIndex = 19
        Me.textboxColegio.Text = ""
        '
        'textBoxNumColegiado
        '
        Me.textBoxNumColegiado.AllowChangeColor = False
        Me.textBoxNumColegiado.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.textBoxNumColegiado.DecimalNumber = CType(0, Double)
        Me.textBoxNumColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxNumColegiado.Location = New System.Drawing.Point(424, 76)
        Me.textBoxNumColegiado.MaxLength = 15
        Me.textBoxNumColegiado.Name = "textBoxNumColegiado"
        Me.textBoxNumColegiado.NumberOfDecimalDigits = 2
        Me.textBoxNumColegiado.ResourceKeyForTooltip = Nothing
        Me.textBoxNumColegiado.Size = New System.Drawing.Size(80, 24)
        Me.textBoxNumColegiado.StoreDecimalNumber = False
        Me.textBoxNumColegiado.TabIndex = 20
        Me.textBoxNumColegiado.Text = ""
        '
        'labelNumCol
        '
        Me.labelNumCol.AllowChangeColor = False
        Me.labelNumCol.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelNumCol.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNumCol.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelNumCol.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelNumCol.Location = New System.Drawing.Point(336, 80)
        Me.labelNumCol.Multiline = True
        Me.labelNumCol.Name = "labelNumCol"
        Me.labelNumCol.ReadOnly = True
        Me.labelNumCol.ResourceKeyForTooltip = Nothing
        Me.labelNumCol.Size = New System.Drawing.Size(80, 20)
        Me.labelNumCol.TabIndex = 280
        Me.labelNumCol.TabStop = False
        Me.labelNumCol.Text = "Nº Colegiado"
        '
        'dtPickerFechaInicio
        '
        Me.dtPickerFechaInicio.AllowChangeColor = False
        Me.dtPickerFechaInicio.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtPickerFechaInicio.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.dtPickerFechaInicio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtPickerFechaInicio.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPickerFechaInicio.Location = New System.Drawing.Point(96, 24)
        Me.dtPickerFechaInicio.Name = "dtPickerFechaInicio"
        Me.dtPickerFechaInicio.Size = New System.Drawing.Size(96, 24)
        Me.dtPickerFechaInicio.TabIndex = 13
        '
        'groupboxSociedades
        '
        Me.groupboxSociedades.AllowChangeColor = False
        Me.groupboxSociedades.Controls.Add(Me.lblEuros)
        Me.groupboxSociedades.Controls.Add(Me.labelMotivo)
        Me.groupboxSociedades.Controls.Add(Me.comboBoxMotivo)
        Me.groupboxSociedades.Controls.Add(Me.LabelDuracionSociedad)
        Me.groupboxSociedades.Controls.Add(Me.labelFechaFinalSociedad)
        Me.groupboxSociedades.Controls.Add(Me.dtPickerFechaFinalSoc)
        Me.groupboxSociedades.Controls.Add(Me.dtPickerFechaInicialSoc)
        Me.groupboxSociedades.Controls.Add(Me.labelFechaInicialSociedad)
        Me.groupboxSociedades.Controls.Add(Me.TextBoxActividad)
        Me.groupboxSociedades.Controls.Add(Me.LabelActividad)
        Me.groupboxSociedades.Controls.Add(Me.TextBoxPatrimonio)
        Me.groupboxSociedades.Controls.Add(Me.labelPatrimonio)
        Me.groupboxSociedades.Controls.Add(Me.gridHistorialCaracteristicas)
        Me.groupboxSociedades.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupboxSociedades.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupboxSociedades.Location = New System.Drawing.Point(8, 224)
        Me.groupboxSociedades.Name = "groupboxSociedades"
        Me.groupboxSociedades.Size = New System.Drawing.Size(788, 182)
        Me.groupboxSociedades.TabIndex = 281
        Me.groupboxSociedades.TabStop = False
        Me.groupboxSociedades.text = "Sociedades"
        '
        'labelMotivo
        '
        Me.labelMotivo.AllowChangeColor = False
        Me.labelMotivo.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelMotivo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMotivo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelMotivo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelMotivo.Location = New System.Drawing.Point(488, 136)
        Me.labelMotivo.Multiline = True
        Me.labelMotivo.Name = "labelMotivo"
        Me.labelMotivo.ReadOnly = True
        Me.labelMotivo.ResourceKeyForTooltip = Nothing
        Me.labelMotivo.Size = New System.Drawing.Size(112, 24)
        Me.labelMotivo.TabIndex = 286
        Me.labelMotivo.TabStop = False
        Me.labelMotivo.Text = "Motivo "
        '
        'comboBoxMotivo
        '
        Me.comboBoxMotivo.AllowChangeColor = False
        Me.comboBoxMotivo.AutoComplete = False
        Me.comboBoxMotivo.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.comboBoxMotivo.DisplayMember = Nothing
        Me.comboBoxMotivo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBoxMotivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboBoxMotivo.Location = New System.Drawing.Point(600, 136)
        Me.comboBoxMotivo.Name = "comboBoxMotivo"
        Me.comboBoxMotivo.ResourceKeyForTooltip = Nothing
        Me.comboBoxMotivo.Size = New System.Drawing.Size(176, 24)
        Me.comboBoxMotivo.TabIndex = 8
        Me.comboBoxMotivo.ValueMember = Nothing
        '
        'LabelDuracionSociedad
        '
        Me.LabelDuracionSociedad.AllowChangeColor = False
        Me.LabelDuracionSociedad.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelDuracionSociedad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelDuracionSociedad.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDuracionSociedad.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelDuracionSociedad.Location = New System.Drawing.Point(16, 24)
        Me.LabelDuracionSociedad.Multiline = True
        Me.LabelDuracionSociedad.Name = "LabelDuracionSociedad"
        Me.LabelDuracionSociedad.ReadOnly = True
        Me.LabelDuracionSociedad.ResourceKeyForTooltip = Nothing
        Me.LabelDuracionSociedad.Size = New System.Drawing.Size(152, 24)
        Me.LabelDuracionSociedad.TabIndex = 33
        Me.LabelDuracionSociedad.TabStop = False
        Me.LabelDuracionSociedad.Text = "Duración de la sociedad"
        '
        'labelFechaFinalSociedad
        '
        Me.labelFechaFinalSociedad.AllowChangeColor = False
        Me.labelFechaFinalSociedad.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFechaFinalSociedad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaFinalSociedad.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelFechaFinalSociedad.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaFinalSociedad.Location = New System.Drawing.Point(32, 74)
        Me.labelFechaFinalSociedad.Multiline = True
        Me.labelFechaFinalSociedad.Name = "labelFechaFinalSociedad"
        Me.labelFechaFinalSociedad.ReadOnly = True
        Me.labelFechaFinalSociedad.ResourceKeyForTooltip = Nothing
        Me.labelFechaFinalSociedad.Size = New System.Drawing.Size(56, 24)
        Me.labelFechaFinalSociedad.TabIndex = 31
        Me.labelFechaFinalSociedad.TabStop = False
        Me.labelFechaFinalSociedad.Text = "F. Final"
        '
        'dtPickerFechaFinalSoc
        '
        Me.dtPickerFechaFinalSoc.AllowChangeColor = False
        Me.dtPickerFechaFinalSoc.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtPickerFechaFinalSoc.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.dtPickerFechaFinalSoc.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtPickerFechaFinalSoc.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPickerFechaFinalSoc.Location = New System.Drawing.Point(96, 74)
        Me.dtPickerFechaFinalSoc.Name = "dtPickerFechaFinalSoc"
        Me.dtPickerFechaFinalSoc.ShowCheckBox = True
        Me.dtPickerFechaFinalSoc.Size = New System.Drawing.Size(116, 24)
        Me.dtPickerFechaFinalSoc.TabIndex = 5
        '
        'dtPickerFechaInicialSoc
        '
        Me.dtPickerFechaInicialSoc.AllowChangeColor = False
        Me.dtPickerFechaInicialSoc.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtPickerFechaInicialSoc.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.dtPickerFechaInicialSoc.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtPickerFechaInicialSoc.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPickerFechaInicialSoc.Location = New System.Drawing.Point(96, 48)
        Me.dtPickerFechaInicialSoc.Name = "dtPickerFechaInicialSoc"
        Me.dtPickerFechaInicialSoc.ShowCheckBox = True
        Me.dtPickerFechaInicialSoc.Size = New System.Drawing.Size(116, 24)
        Me.dtPickerFechaInicialSoc.TabIndex = 4
        '
        'labelFechaInicialSociedad
        '
        Me.labelFechaInicialSociedad.AllowChangeColor = False
        Me.labelFechaInicialSociedad.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFechaInicialSociedad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaInicialSociedad.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelFechaInicialSociedad.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaInicialSociedad.Location = New System.Drawing.Point(32, 48)
        Me.labelFechaInicialSociedad.Multiline = True
        Me.labelFechaInicialSociedad.Name = "labelFechaInicialSociedad"
        Me.labelFechaInicialSociedad.ReadOnly = True
        Me.labelFechaInicialSociedad.ResourceKeyForTooltip = Nothing
        Me.labelFechaInicialSociedad.Size = New System.Drawing.Size(72, 24)
        Me.labelFechaInicialSociedad.TabIndex = 29
        Me.labelFechaInicialSociedad.TabStop = False
        Me.labelFechaInicialSociedad.Text = "F.Inicial"
        '
        'TextBoxActividad
        '
        Me.TextBoxActividad.AllowChangeColor = False
        Me.TextBoxActividad.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxActividad.DecimalNumber = CType(0, Double)
        Me.TextBoxActividad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxActividad.Location = New System.Drawing.Point(96, 104)
        Me.TextBoxActividad.MaxLength = 250
        Me.TextBoxActividad.Name = "TextBoxActividad"
        Me.TextBoxActividad.NumberOfDecimalDigits = 2
        Me.TextBoxActividad.ResourceKeyForTooltip = Nothing
        Me.TextBoxActividad.Size = New System.Drawing.Size(352, 24)
        Me.TextBoxActividad.StoreDecimalNumber = False
        Me.TextBoxActividad.TabIndex = 6
        Me.TextBoxActividad.Text = ""
        '
        'LabelActividad
        '
        Me.LabelActividad.AllowChangeColor = False
        Me.LabelActividad.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelActividad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelActividad.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelActividad.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelActividad.Location = New System.Drawing.Point(16, 104)
        Me.LabelActividad.Multiline = True
        Me.LabelActividad.Name = "LabelActividad"
        Me.LabelActividad.ReadOnly = True
        Me.LabelActividad.ResourceKeyForTooltip = Nothing
        Me.LabelActividad.Size = New System.Drawing.Size(80, 24)
        Me.LabelActividad.TabIndex = 4
        Me.LabelActividad.TabStop = False
        Me.LabelActividad.Text = "Actividad"
        '
        'TextBoxPatrimonio
        '
        Me.TextBoxPatrimonio.AllowChangeColor = False
        Me.TextBoxPatrimonio.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxPatrimonio.DecimalNumber = CType(0, Double)
        Me.TextBoxPatrimonio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxPatrimonio.Location = New System.Drawing.Point(96, 130)
        Me.TextBoxPatrimonio.MaxLength = 20
        Me.TextBoxPatrimonio.Name = "TextBoxPatrimonio"
        Me.TextBoxPatrimonio.NumberOfDecimalDigits = 2
        Me.TextBoxPatrimonio.ResourceKeyForTooltip = Nothing
        Me.TextBoxPatrimonio.Size = New System.Drawing.Size(88, 24)
        Me.TextBoxPatrimonio.StoreDecimalNumber = True
        Me.TextBoxPatrimonio.TabIndex = 7
        Me.TextBoxPatrimonio.Text = ""
        '
        'labelPatrimonio
        '
        Me.labelPatrimonio.AllowChangeColor = False
        Me.labelPatrimonio.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelPatrimonio.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPatrimonio.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPatrimonio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPatrimonio.Location = New System.Drawing.Point(16, 130)
        Me.labelPatrimonio.Multiline = True
        Me.labelPatrimonio.Name = "labelPatrimonio"
        Me.labelPatrimonio.ReadOnly = True
        Me.labelPatrimonio.ResourceKeyForTooltip = Nothing
        Me.labelPatrimonio.Size = New System.Drawing.Size(80, 24)
        Me.labelPatrimonio.TabIndex = 0
        Me.labelPatrimonio.TabStop = False
        Me.labelPatrimonio.Text = "Patrimonio"
        '
        'gridHistorialCaracteristicas
        '
        Me.gridHistorialCaracteristicas.AllowDragSelectedCols = True
        Me.gridHistorialCaracteristicas.AllowResizeToFit = False
        Me.gridHistorialCaracteristicas.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.gridHistorialCaracteristicas.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridHistorialCaracteristicas.ExtendedTextColumns = Nothing
        Me.gridHistorialCaracteristicas.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.gridHistorialCaracteristicas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridHistorialCaracteristicas.Location = New System.Drawing.Point(6, 18)
        Me.gridHistorialCaracteristicas.Name = "gridHistorialCaracteristicas"
        Me.gridHistorialCaracteristicas.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridHistorialCaracteristicas.ResourceKeyForTooltip = Nothing
        Me.gridHistorialCaracteristicas.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideSelect
        Me.gridHistorialCaracteristicas.ShowHandCursor = False
        Me.gridHistorialCaracteristicas.ShowPopUpForText = False
        Me.gridHistorialCaracteristicas.Size = New System.Drawing.Size(776, 158)
        Me.gridHistorialCaracteristicas.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.gridHistorialCaracteristicas.TabIndex = 284
        GridStyleInfo2.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo2.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo2.Font.Bold = False
        GridStyleInfo2.Font.Facename = "Tahoma"
        GridStyleInfo2.Font.Italic = False
        GridStyleInfo2.Font.Size = 8.0!
        GridStyleInfo2.Font.Strikeout = False
        GridStyleInfo2.Font.Underline = False
        Me.gridHistorialCaracteristicas.TableStyle = GridStyleInfo2
        Me.gridHistorialCaracteristicas.Text = "Sociedades"
        Me.gridHistorialCaracteristicas.ThemesEnabled = True
        '
        'PanelAceptarSociedad
        '
        Me.PanelAceptarSociedad.AllowChangeColor = False
        Me.PanelAceptarSociedad.BackColor = System.Drawing.Color.Transparent
        Me.PanelAceptarSociedad.Controls.Add(Me.buttonAceptarDatosSociedad)
        Me.PanelAceptarSociedad.Controls.Add(Me.buttonCancelDatosSociedad)
        Me.PanelAceptarSociedad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelAceptarSociedad.Location = New System.Drawing.Point(704, 408)
        Me.PanelAceptarSociedad.Name = "PanelAceptarSociedad"
        Me.PanelAceptarSociedad.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.PanelAceptarSociedad.Size = New System.Drawing.Size(80, 38)
        Me.PanelAceptarSociedad.TabIndex = 9
        '
        'buttonAceptarDatosSociedad
        '
        Me.buttonAceptarDatosSociedad.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptarDatosSociedad.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAceptarDatosSociedad.Location = New System.Drawing.Point(8, 8)
        Me.buttonAceptarDatosSociedad.Name = "buttonAceptarDatosSociedad"
        Me.buttonAceptarDatosSociedad.ResourceKeyForBgImage = Nothing
        Me.buttonAceptarDatosSociedad.ResourceKeyForTooltip = Nothing
        Me.buttonAceptarDatosSociedad.Size = New System.Drawing.Size(64, 22)
        Me.buttonAceptarDatosSociedad.TabIndex = 10
        Me.buttonAceptarDatosSociedad.Text = "Aceptar"
        '
        'buttonCancelDatosSociedad
        '
        Me.buttonCancelDatosSociedad.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCancelDatosSociedad.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelDatosSociedad.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelDatosSociedad.Location = New System.Drawing.Point(8, 8)
        Me.buttonCancelDatosSociedad.Name = "buttonCancelDatosSociedad"
        Me.buttonCancelDatosSociedad.ResourceKeyForBgImage = Nothing
        Me.buttonCancelDatosSociedad.ResourceKeyForTooltip = Nothing
        Me.buttonCancelDatosSociedad.Size = New System.Drawing.Size(64, 22)
        Me.buttonCancelDatosSociedad.TabIndex = 15
        Me.buttonCancelDatosSociedad.TabStop = False
        Me.buttonCancelDatosSociedad.Text = "Cancel"
        '
        'labelDuracionRepresentacion
        '
        Me.labelDuracionRepresentacion.AllowChangeColor = False
        Me.labelDuracionRepresentacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelDuracionRepresentacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDuracionRepresentacion.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelDuracionRepresentacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDuracionRepresentacion.Location = New System.Drawing.Point(624, 25)
        Me.labelDuracionRepresentacion.Multiline = True
        Me.labelDuracionRepresentacion.Name = "labelDuracionRepresentacion"
        Me.labelDuracionRepresentacion.ReadOnly = True
        Me.labelDuracionRepresentacion.ResourceKeyForTooltip = Nothing
        Me.labelDuracionRepresentacion.Size = New System.Drawing.Size(152, 20)
        Me.labelDuracionRepresentacion.TabIndex = 32
        Me.labelDuracionRepresentacion.TabStop = False
        Me.labelDuracionRepresentacion.Text = "Duración representación"
        '
        'labelFechaFinalRepresentacion
        '
        Me.labelFechaFinalRepresentacion.AllowChangeColor = False
        Me.labelFechaFinalRepresentacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFechaFinalRepresentacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaFinalRepresentacion.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelFechaFinalRepresentacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaFinalRepresentacion.Location = New System.Drawing.Point(576, 76)
        Me.labelFechaFinalRepresentacion.Multiline = True
        Me.labelFechaFinalRepresentacion.Name = "labelFechaFinalRepresentacion"
        Me.labelFechaFinalRepresentacion.ReadOnly = True
        Me.labelFechaFinalRepresentacion.ResourceKeyForTooltip = Nothing
        Me.labelFechaFinalRepresentacion.Size = New System.Drawing.Size(80, 24)
        Me.labelFechaFinalRepresentacion.TabIndex = 27
        Me.labelFechaFinalRepresentacion.TabStop = False
        Me.labelFechaFinalRepresentacion.Text = "F. Final"
        '
        'dtTimePickerFechaFinRep
        '
        Me.dtTimePickerFechaFinRep.AllowChangeColor = False
        Me.dtTimePickerFechaFinRep.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtTimePickerFechaFinRep.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.dtTimePickerFechaFinRep.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtTimePickerFechaFinRep.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtTimePickerFechaFinRep.Location = New System.Drawing.Point(664, 76)
        Me.dtTimePickerFechaFinRep.Name = "dtTimePickerFechaFinRep"
        Me.dtTimePickerFechaFinRep.ShowCheckBox = True
        Me.dtTimePickerFechaFinRep.Size = New System.Drawing.Size(112, 24)
        Me.dtTimePickerFechaFinRep.TabIndex = 22
        '
        'dtTimePickerFechaInicioRep
        '
        Me.dtTimePickerFechaInicioRep.AllowChangeColor = False
        Me.dtTimePickerFechaInicioRep.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtTimePickerFechaInicioRep.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.dtTimePickerFechaInicioRep.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtTimePickerFechaInicioRep.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtTimePickerFechaInicioRep.Location = New System.Drawing.Point(664, 50)
        Me.dtTimePickerFechaInicioRep.Name = "dtTimePickerFechaInicioRep"
        Me.dtTimePickerFechaInicioRep.ShowCheckBox = True
        Me.dtTimePickerFechaInicioRep.Size = New System.Drawing.Size(112, 24)
        Me.dtTimePickerFechaInicioRep.TabIndex = 21
        '
        'labelFechaInicialRepresentacion
        '
        Me.labelFechaInicialRepresentacion.AllowChangeColor = False
        Me.labelFechaInicialRepresentacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFechaInicialRepresentacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaInicialRepresentacion.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelFechaInicialRepresentacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaInicialRepresentacion.Location = New System.Drawing.Point(576, 50)
        Me.labelFechaInicialRepresentacion.Multiline = True
        Me.labelFechaInicialRepresentacion.Name = "labelFechaInicialRepresentacion"
        Me.labelFechaInicialRepresentacion.ReadOnly = True
        Me.labelFechaInicialRepresentacion.ResourceKeyForTooltip = Nothing
        Me.labelFechaInicialRepresentacion.Size = New System.Drawing.Size(88, 24)
        Me.labelFechaInicialRepresentacion.TabIndex = 8
        Me.labelFechaInicialRepresentacion.TabStop = False
        Me.labelFechaInicialRepresentacion.Text = "F. Inicial"
        '
        'gridHistorialMiembros
        '
        Me.gridHistorialMiembros.AllowDragSelectedCols = True
        Me.gridHistorialMiembros.AllowResizeToFit = False
        Me.gridHistorialMiembros.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.gridHistorialMiembros.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridHistorialMiembros.ExtendedTextColumns = Nothing
        Me.gridHistorialMiembros.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.gridHistorialMiembros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridHistorialMiembros.Location = New System.Drawing.Point(8, 16)
        Me.gridHistorialMiembros.Name = "gridHistorialMiembros"
        Me.gridHistorialMiembros.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridHistorialMiembros.ResourceKeyForTooltip = Nothing
        Me.gridHistorialMiembros.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideSelect
        Me.gridHistorialMiembros.ShowHandCursor = False
        Me.gridHistorialMiembros.ShowPopUpForText = False
        Me.gridHistorialMiembros.Size = New System.Drawing.Size(784, 160)
        Me.gridHistorialMiembros.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.gridHistorialMiembros.TabIndex = 0
        GridStyleInfo3.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo3.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo3.Font.Bold = False
        GridStyleInfo3.Font.Facename = "Tahoma"
        GridStyleInfo3.Font.Italic = False
        GridStyleInfo3.Font.Size = 8.0!
        GridStyleInfo3.Font.Strikeout = False
        GridStyleInfo3.Font.Underline = False
        Me.gridHistorialMiembros.TableStyle = GridStyleInfo3
        Me.gridHistorialMiembros.Text = "Sociedades"
        Me.gridHistorialMiembros.ThemesEnabled = True
        '
        'groupboxdatosmiembro
        '
        Me.groupboxdatosmiembro.AllowChangeColor = False
        Me.groupboxdatosmiembro.Controls.Add(Me.checkboxArquitecto)
        Me.groupboxdatosmiembro.Controls.Add(Me.checkBoxProfesional)
        Me.groupboxdatosmiembro.Controls.Add(Me.NUpDownPorcentaje)
        Me.groupboxdatosmiembro.Controls.Add(Me.labelPorcentaje)
        Me.groupboxdatosmiembro.Controls.Add(Me.labelFechaInicial)
        Me.groupboxdatosmiembro.Controls.Add(Me.checkBoxAdmin)
        Me.groupboxdatosmiembro.Controls.Add(Me.labelColegio)
        Me.groupboxdatosmiembro.Controls.Add(Me.textboxColegio)
        Me.groupboxdatosmiembro.Controls.Add(Me.textBoxNumColegiado)
        Me.groupboxdatosmiembro.Controls.Add(Me.TextBoxProfesion)
        Me.groupboxdatosmiembro.Controls.Add(Me.dtPickerFechaInicio)
        Me.groupboxdatosmiembro.Controls.Add(Me.labelNumCol)
        Me.groupboxdatosmiembro.Controls.Add(Me.Labelprofesion)
        Me.groupboxdatosmiembro.Controls.Add(Me.dtTimePickerFechaInicioRep)
        Me.groupboxdatosmiembro.Controls.Add(Me.dtTimePickerFechaFinRep)
        Me.groupboxdatosmiembro.Controls.Add(Me.labelFechaInicialRepresentacion)
        Me.groupboxdatosmiembro.Controls.Add(Me.labelFechaFinalRepresentacion)
        Me.groupboxdatosmiembro.Controls.Add(Me.labelDuracionRepresentacion)
        Me.groupboxdatosmiembro.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupboxdatosmiembro.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupboxdatosmiembro.Location = New System.Drawing.Point(8, 442)
        Me.groupboxdatosmiembro.Name = "groupboxdatosmiembro"
        Me.groupboxdatosmiembro.Size = New System.Drawing.Size(788, 110)
        Me.groupboxdatosmiembro.TabIndex = 13
        Me.groupboxdatosmiembro.TabStop = False
        Me.groupboxdatosmiembro.text = "Datos de miembro"
        '
        'checkboxArquitecto
        '
        Me.checkboxArquitecto.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkboxArquitecto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkboxArquitecto.Location = New System.Drawing.Point(424, 24)
        Me.checkboxArquitecto.Name = "checkboxArquitecto"
        Me.checkboxArquitecto.ResourceKeyForTooltip = Nothing
        Me.checkboxArquitecto.Size = New System.Drawing.Size(80, 20)
        Me.checkboxArquitecto.TabIndex = 16
        Me.checkboxArquitecto.Text = "Arquitecto"
        Me.checkboxArquitecto.Visible = False
        '
        'checkBoxProfesional
        '
        Me.checkBoxProfesional.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxProfesional.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkBoxProfesional.Location = New System.Drawing.Point(336, 24)
        Me.checkBoxProfesional.Name = "checkBoxProfesional"
        Me.checkBoxProfesional.ResourceKeyForTooltip = Nothing
        Me.checkBoxProfesional.Size = New System.Drawing.Size(88, 20)
        Me.checkBoxProfesional.TabIndex = 15
        Me.checkBoxProfesional.Text = "Profesional"
        Me.checkBoxProfesional.Visible = False
        '
        'UcDatosPersona
        '
        Me.UcDatosPersona.AllowChangeColor = False
        Me.UcDatosPersona.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.UcDatosPersona.Location = New System.Drawing.Point(8, 282)
        Me.UcDatosPersona.Name = "UcDatosPersona"
        Me.UcDatosPersona.Size = New System.Drawing.Size(788, 160)
        Me.UcDatosPersona.TabIndex = 12
        '
        'rbtEliminados
        '
        Me.rbtEliminados.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtEliminados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtEliminados.Location = New System.Drawing.Point(128, 184)
        Me.rbtEliminados.Name = "rbtEliminados"
        Me.rbtEliminados.ResourceKeyForTooltip = Nothing
        Me.rbtEliminados.Size = New System.Drawing.Size(88, 24)
        Me.rbtEliminados.TabIndex = 283
        Me.rbtEliminados.Text = "Eliminados"
        '
        'rbtVigentes
        '
        Me.rbtVigentes.Checked = True
        Me.rbtVigentes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtVigentes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtVigentes.Location = New System.Drawing.Point(32, 184)
        Me.rbtVigentes.Name = "rbtVigentes"
        Me.rbtVigentes.ResourceKeyForTooltip = Nothing
        Me.rbtVigentes.Size = New System.Drawing.Size(88, 24)
        Me.rbtVigentes.TabIndex = 282
        Me.rbtVigentes.TabStop = True
        Me.rbtVigentes.Text = "Vigentes"
        '
        'checkboxHistorico
        '
        Me.checkboxHistorico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkboxHistorico.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkboxHistorico.Location = New System.Drawing.Point(32, 416)
        Me.checkboxHistorico.Name = "checkboxHistorico"
        Me.checkboxHistorico.ResourceKeyForTooltip = Nothing
        Me.checkboxHistorico.Size = New System.Drawing.Size(104, 20)
        Me.checkboxHistorico.TabIndex = 287
        Me.checkboxHistorico.Text = "Historico"
        Me.checkboxHistorico.Visible = False
        '
        'lblEuros
        '
        Me.lblEuros.AllowChangeColor = False
        Me.lblEuros.BackColor = System.Drawing.SystemColors.Window
        Me.lblEuros.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblEuros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblEuros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblEuros.Location = New System.Drawing.Point(186, 132)
        Me.lblEuros.Multiline = True
        Me.lblEuros.Name = "lblEuros"
        Me.lblEuros.ReadOnly = True
        Me.lblEuros.ResourceKeyForTooltip = Nothing
        Me.lblEuros.Size = New System.Drawing.Size(16, 20)
        Me.lblEuros.TabIndex = 288
        Me.lblEuros.TabStop = False
        Me.lblEuros.Text = "€"
        '
        'FormSociedadesProfesionales
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(824, 636)
        Me.Controls.Add(Me.PanelAceptarSociedad)
        Me.Controls.Add(Me.rbtEliminados)
        Me.Controls.Add(Me.rbtVigentes)
        Me.Controls.Add(Me.groupboxSociedades)
        Me.Controls.Add(Me.groupboxdatosmiembro)
        Me.Controls.Add(Me.PanelAceptarProfesional)
        Me.Controls.Add(Me.PanelBusquedaSencilla)
        Me.Controls.Add(Me.WinRoundPanel3)
        Me.Controls.Add(Me.gridHistorialMiembros)
        Me.Controls.Add(Me.GridSociedades)
        Me.Controls.Add(Me.checkboxHistorico)
        Me.Controls.Add(Me.UcDatosPersona)
        Me.Name = "FormSociedadesProfesionales"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.SetChildIndex(Me.UcDatosPersona, 0)
        Me.Controls.SetChildIndex(Me.checkboxHistorico, 0)
        Me.Controls.SetChildIndex(Me.GridSociedades, 0)
        Me.Controls.SetChildIndex(Me.gridHistorialMiembros, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel3, 0)
        Me.Controls.SetChildIndex(Me.PanelBusquedaSencilla, 0)
        Me.Controls.SetChildIndex(Me.PanelAceptarProfesional, 0)
        Me.Controls.SetChildIndex(Me.groupboxdatosmiembro, 0)
        Me.Controls.SetChildIndex(Me.groupboxSociedades, 0)
        Me.Controls.SetChildIndex(Me.rbtVigentes, 0)
        Me.Controls.SetChildIndex(Me.rbtEliminados, 0)
        Me.Controls.SetChildIndex(Me.PanelAceptarSociedad, 0)
        CType(Me.GridSociedades, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WinRoundPanel3.ResumeLayout(False)
        Me.PanelAceptarProfesional.ResumeLayout(False)
        CType(Me.NUpDownPorcentaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupboxSociedades.ResumeLayout(False)
        CType(Me.gridHistorialCaracteristicas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelAceptarSociedad.ResumeLayout(False)
        CType(Me.gridHistorialMiembros, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupboxdatosmiembro.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region


    Friend WithEvents butonCancelar As Gui.Forms.WinButton
    Friend WithEvents butonGuardar As Gui.Forms.WinButton
    Friend WithEvents butonBuscarColegiado As Gui.Forms.WinButton
    Friend WithEvents butonAgregar As Gui.Forms.WinButton
    Friend WithEvents GridSociedades As Gui.Forms.WinDataGrid
    Friend WithEvents WinRoundPanel3 As SolteVan.EvlaRex.PanelRedondo
    Friend WithEvents btCancel As Gui.Forms.WinButton
    Friend WithEvents btSave As Gui.Forms.WinButton
    Friend WithEvents btRejectChanges As Gui.Forms.WinButton
    Friend WithEvents Labelprofesion As Gui.Forms.WinLabel
    Friend WithEvents PanelBusquedaSencilla As SolteVan.EvlaRex.PanelBusquedaSencilla
    Friend WithEvents TextBoxProfesion As Gui.Forms.WinTextBox
    Friend WithEvents buttonAceptarProfesional As Gui.Forms.WinButton
    Friend WithEvents PanelAceptarProfesional As Gui.Forms.WinRoundPanel
    Friend WithEvents NUpDownPorcentaje As Gui.Forms.WinNumericUpDown
    Friend WithEvents labelPorcentaje As Gui.Forms.WinLabel
    Friend WithEvents labelFechaInicial As Gui.Forms.WinLabel
    Friend WithEvents checkBoxAdmin As Gui.Forms.WinCheckBox
    Friend WithEvents labelColegio As Gui.Forms.WinLabel
    Friend WithEvents textboxColegio As Gui.Forms.WinTextBox
    Friend WithEvents textBoxNumColegiado As Gui.Forms.WinTextBox
    Friend WithEvents labelNumCol As Gui.Forms.WinLabel
    Friend WithEvents dtPickerFechaInicio As Gui.Forms.WinDateTimePicker
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents groupboxSociedades As Gui.Forms.WinGroupBox
    Friend WithEvents TextBoxActividad As Gui.Forms.WinTextBox
    Friend WithEvents LabelActividad As Gui.Forms.WinLabel
    Protected Friend WithEvents TextBoxPatrimonio As Gui.Forms.WinTextBox
    Friend WithEvents labelPatrimonio As Gui.Forms.WinLabel
    Friend WithEvents PanelAceptarSociedad As Gui.Forms.WinRoundPanel
    Friend WithEvents buttonCancelDatosSociedad As Gui.Forms.WinButton
    Friend WithEvents buttonAceptarDatosSociedad As Gui.Forms.WinButton
    Friend WithEvents dtPickerFechaFinalSoc As Gui.Forms.WinDateTimePicker
    Friend WithEvents dtPickerFechaInicialSoc As Gui.Forms.WinDateTimePicker
    Friend WithEvents groupboxdatosmiembro As Gui.Forms.WinGroupBox
    Friend WithEvents checkBoxProfesional As Gui.Forms.WinCheckBox
    Friend WithEvents checkboxArquitecto As Gui.Forms.WinCheckBox
    Friend WithEvents labelDuracionRepresentacion As Gui.Forms.WinLabel
    Friend WithEvents labelFechaFinalRepresentacion As Gui.Forms.WinLabel
    Friend WithEvents dtTimePickerFechaFinRep As Gui.Forms.WinDateTimePicker
    Friend WithEvents dtTimePickerFechaInicioRep As Gui.Forms.WinDateTimePicker
    Friend WithEvents labelFechaInicialRepresentacion As Gui.Forms.WinLabel
    Friend WithEvents LabelDuracionSociedad As Gui.Forms.WinLabel
    Friend WithEvents labelFechaFinalSociedad As Gui.Forms.WinLabel
    Friend WithEvents labelFechaInicialSociedad As Gui.Forms.WinLabel
    Friend WithEvents gridHistorialCaracteristicas As Gui.Forms.WinDataGrid
    Friend WithEvents gridHistorialMiembros As Gui.Forms.WinDataGrid
    Friend WithEvents comboBoxMotivo As Gui.Forms.WinComboBox
    Friend WithEvents labelMotivo As Gui.Forms.WinLabel
    Protected Friend WithEvents UcDatosPersona As SolteVan.EvlaRex.Entidades.UCDatosPersona
    Friend WithEvents rbtEliminados As Gui.Forms.WinRadioButton
    Friend WithEvents rbtVigentes As Gui.Forms.WinRadioButton
    Friend WithEvents checkboxHistorico As Gui.Forms.WinCheckBox
    Friend WithEvents lblEuros As Gui.Forms.WinLabel
End Class
