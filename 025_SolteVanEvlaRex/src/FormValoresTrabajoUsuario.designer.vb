<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class FormValoresTrabajoUsuario
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents dtFechaTrabajoAltas As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinlabelDelegacionTrabajo As Gui.Forms.WinLabel
    Public WithEvents comboDelegacion As Gui.Forms.WinComboBox
    Friend WithEvents checkBoxPedirDatosTecnicos As Gui.Forms.WinCheckBox
    Friend WithEvents checkBoxPedirDatosEconomicos As Gui.Forms.WinCheckBox
    Friend WithEvents LabelPedirDatosTecnicos As Gui.Forms.WinLabel
    Friend WithEvents LabelPedirDatosEconomicos As Gui.Forms.WinLabel
    Friend WithEvents WinlabelIdioma As Gui.Forms.WinLabel
    Public WithEvents ComboBoxIdioma As Gui.Forms.WinComboBox
    Friend WithEvents winLabelFechaTrabajoAltas As Gui.Forms.WinLabel
    Public WithEvents ComboBoxTipoPago As Gui.Forms.WinComboBox
    Friend WithEvents winLabelModoPago As Gui.Forms.WinLabel
    Friend WithEvents LabelColumnasIncidencias As Gui.Forms.WinLabel
    Public WithEvents ComboBoxColumnasIncidencias As Gui.Forms.WinComboBox
    Friend WithEvents labelAlmacen As Gui.Forms.WinLabel
    Public WithEvents ComboBoxAlmacenes As Gui.Forms.WinComboBox
    Public WithEvents ComboBoxExpRecientes As Gui.Forms.WinComboBox
    Friend WithEvents LabelExpRecientes As Gui.Forms.WinLabel
    Friend WithEvents labelVerExplorador As Gui.Forms.WinLabel
    Friend WithEvents CheckBoxVerExplorador As Gui.Forms.WinCheckBox
    Public WithEvents comboBoxOrdenExplorador As Gui.Forms.WinComboBox
    Friend WithEvents labelOrdenExplorador As Gui.Forms.WinLabel
    Friend WithEvents buttonColorPanelIzq As Gui.Forms.WinButton
    Friend WithEvents labelColorPanelIzq As Gui.Forms.WinLabel
    Friend WithEvents labelColor As Gui.Forms.WinLabel
    Friend WithEvents buttonValoresIniciales As Gui.Forms.WinButton
    Friend WithEvents labelUltimosMeses As Gui.Forms.WinLabel
    Friend WithEvents labelMeses As Gui.Forms.WinLabel
    Public WithEvents ComboBoxMesesAtrasFechaExplorador As Gui.Forms.WinComboBox
    Friend WithEvents labelDescargaAdministracion As Gui.Forms.WinLabel
    Friend WithEvents CheckBoxDescargaAdministracion As Gui.Forms.WinCheckBox
    Friend WithEvents WinLabelresena As Gui.Forms.WinLabel
    Public WithEvents TextBoxResena As Gui.Forms.WinTextBox
    Friend WithEvents LabelMostrarConfirmaciónIncorporacionArchivos As Gui.Forms.WinLabel
    Friend WithEvents CheckBoxMostrarConfirmacionArchivos As Gui.Forms.WinCheckBox
    Public WithEvents WinComboBoxSelloBackGround As Gui.Forms.WinComboBox
    Friend WithEvents labelSelloBackGround As Gui.Forms.WinLabel
    Public WithEvents ComboTipoEstructura As Gui.Forms.WinComboBox
    Friend WithEvents LabelTipoEstructura As Gui.Forms.WinLabel
    Friend WithEvents groupPresentacion As Gui.Forms.WinGroupBox
    Friend WithEvents GroupBoxFuncionamiento As Gui.Forms.WinGroupBox
    Friend WithEvents buttonAceptar As Gui.Forms.WinButton
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents panelBotones As PanelRedondo
    Public WithEvents ComboBoxModoPresentacionTrabajos As Gui.Forms.WinComboBox
    Friend WithEvents labelPresentacionTrabajos As Gui.Forms.WinLabel
    Friend WithEvents LabelAnexarCodigoExpediente As Gui.Forms.WinLabel
    Friend WithEvents checkBoxPromotor As Gui.Forms.WinCheckBox
    Friend WithEvents checkboxMunicipio As Gui.Forms.WinCheckBox
    Friend WithEvents CheckBoxTitulo As Gui.Forms.WinCheckBox
    Public WithEvents comboboxLineasVisado As Gui.Forms.WinComboBox
    Friend WithEvents labellineasvisado As Gui.Forms.WinLabel

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormValoresTrabajoUsuario))
        Me.dtFechaTrabajoAltas = New Gui.Forms.WinDateTimePicker
        Me.winLabelFechaTrabajoAltas = New Gui.Forms.WinLabel
        Me.comboDelegacion = New Gui.Forms.WinComboBox
        Me.WinlabelDelegacionTrabajo = New Gui.Forms.WinLabel
        Me.checkBoxPedirDatosTecnicos = New Gui.Forms.WinCheckBox
        Me.checkBoxPedirDatosEconomicos = New Gui.Forms.WinCheckBox
        Me.LabelPedirDatosTecnicos = New Gui.Forms.WinLabel
        Me.LabelPedirDatosEconomicos = New Gui.Forms.WinLabel
        Me.WinlabelIdioma = New Gui.Forms.WinLabel
        Me.ComboBoxIdioma = New Gui.Forms.WinComboBox
        Me.winLabelModoPago = New Gui.Forms.WinLabel
        Me.ComboBoxTipoPago = New Gui.Forms.WinComboBox
        Me.LabelColumnasIncidencias = New Gui.Forms.WinLabel
        Me.ComboBoxColumnasIncidencias = New Gui.Forms.WinComboBox
        Me.ComboBoxAlmacenes = New Gui.Forms.WinComboBox
        Me.labelAlmacen = New Gui.Forms.WinLabel
        Me.ComboBoxExpRecientes = New Gui.Forms.WinComboBox
        Me.LabelExpRecientes = New Gui.Forms.WinLabel
        Me.labelVerExplorador = New Gui.Forms.WinLabel
        Me.CheckBoxVerExplorador = New Gui.Forms.WinCheckBox
        Me.comboBoxOrdenExplorador = New Gui.Forms.WinComboBox
        Me.labelOrdenExplorador = New Gui.Forms.WinLabel
        Me.labelColor = New Gui.Forms.WinLabel
        Me.buttonColorPanelIzq = New Gui.Forms.WinButton
        Me.labelColorPanelIzq = New Gui.Forms.WinLabel
        Me.buttonValoresIniciales = New Gui.Forms.WinButton
        Me.ComboBoxMesesAtrasFechaExplorador = New Gui.Forms.WinComboBox
        Me.labelUltimosMeses = New Gui.Forms.WinLabel
        Me.labelMeses = New Gui.Forms.WinLabel
        Me.labelDescargaAdministracion = New Gui.Forms.WinLabel
        Me.CheckBoxDescargaAdministracion = New Gui.Forms.WinCheckBox
        Me.WinLabelresena = New Gui.Forms.WinLabel
        Me.TextBoxResena = New Gui.Forms.WinTextBox
        Me.LabelMostrarConfirmaciónIncorporacionArchivos = New Gui.Forms.WinLabel
        Me.CheckBoxMostrarConfirmacionArchivos = New Gui.Forms.WinCheckBox
        Me.WinComboBoxSelloBackGround = New Gui.Forms.WinComboBox
        Me.labelSelloBackGround = New Gui.Forms.WinLabel
        Me.ComboTipoEstructura = New Gui.Forms.WinComboBox
        Me.LabelTipoEstructura = New Gui.Forms.WinLabel
        Me.groupPresentacion = New Gui.Forms.WinGroupBox
        Me.comboboxLineasVisado = New Gui.Forms.WinComboBox
        Me.labellineasvisado = New Gui.Forms.WinLabel
        Me.LabelAnexarCodigoExpediente = New Gui.Forms.WinLabel
        Me.checkBoxPromotor = New Gui.Forms.WinCheckBox
        Me.checkboxMunicipio = New Gui.Forms.WinCheckBox
        Me.CheckBoxTitulo = New Gui.Forms.WinCheckBox
        Me.ComboBoxModoPresentacionTrabajos = New Gui.Forms.WinComboBox
        Me.labelPresentacionTrabajos = New Gui.Forms.WinLabel
        Me.GroupBoxFuncionamiento = New Gui.Forms.WinGroupBox
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.panelBotones = New PanelRedondo
        Me.groupPresentacion.SuspendLayout()
        Me.GroupBoxFuncionamiento.SuspendLayout()
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()

        Me.dtFechaTrabajoAltas.AllowChangeColor = False
        Me.dtFechaTrabajoAltas.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.dtFechaTrabajoAltas.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtFechaTrabajoAltas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFechaTrabajoAltas.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtFechaTrabajoAltas.Location = New System.Drawing.Point(189, 65)
        Me.dtFechaTrabajoAltas.Name = "dtFechaTrabajoAltas"
        Me.dtFechaTrabajoAltas.Size = New System.Drawing.Size(103, 24)
        Me.dtFechaTrabajoAltas.TabIndex = 0
        Me.dtFechaTrabajoAltas.Value = New Date(2003, 9, 12, 12, 2, 37, 781)

        Me.winLabelFechaTrabajoAltas.AllowChangeColor = False
        Me.winLabelFechaTrabajoAltas.BackColor = System.Drawing.SystemColors.Window
        Me.winLabelFechaTrabajoAltas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.winLabelFechaTrabajoAltas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.winLabelFechaTrabajoAltas.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.winLabelFechaTrabajoAltas.Location = New System.Drawing.Point(16, 65)
        Me.winLabelFechaTrabajoAltas.Multiline = True
        Me.winLabelFechaTrabajoAltas.Name = "winLabelFechaTrabajoAltas"
        Me.winLabelFechaTrabajoAltas.ReadOnly = True
        Me.winLabelFechaTrabajoAltas.ResourceKeyForTooltip = Nothing
        Me.winLabelFechaTrabajoAltas.Size = New System.Drawing.Size(170, 20)
        Me.winLabelFechaTrabajoAltas.TabIndex = 261
        Me.winLabelFechaTrabajoAltas.TabStop = False
        Me.winLabelFechaTrabajoAltas.Text = "Fecha Trabajo para Altas"

        Me.comboDelegacion.AllowChangeColor = False
        Me.comboDelegacion.AutoComplete = True
        Me.comboDelegacion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboDelegacion.DisplayMember = Nothing
        Me.comboDelegacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboDelegacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboDelegacion.ItemHeight = 16
        Me.comboDelegacion.Location = New System.Drawing.Point(188, 24)
        Me.comboDelegacion.Name = "comboDelegacion"
        Me.comboDelegacion.ResourceKeyForTooltip = Nothing
        Me.comboDelegacion.Size = New System.Drawing.Size(248, 24)
        Me.comboDelegacion.TabIndex = 0
        Me.comboDelegacion.TextoPrimerElemento = ""
        Me.comboDelegacion.ValueMember = Nothing

        Me.WinlabelDelegacionTrabajo.AllowChangeColor = False
        Me.WinlabelDelegacionTrabajo.BackColor = System.Drawing.SystemColors.Window
        Me.WinlabelDelegacionTrabajo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinlabelDelegacionTrabajo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinlabelDelegacionTrabajo.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinlabelDelegacionTrabajo.Location = New System.Drawing.Point(14, 24)
        Me.WinlabelDelegacionTrabajo.Multiline = True
        Me.WinlabelDelegacionTrabajo.Name = "WinlabelDelegacionTrabajo"
        Me.WinlabelDelegacionTrabajo.ReadOnly = True
        Me.WinlabelDelegacionTrabajo.ResourceKeyForTooltip = Nothing
        Me.WinlabelDelegacionTrabajo.Size = New System.Drawing.Size(171, 20)
        Me.WinlabelDelegacionTrabajo.TabIndex = 265
        Me.WinlabelDelegacionTrabajo.TabStop = False
        Me.WinlabelDelegacionTrabajo.Text = "Delegación de trabajo"

        Me.checkBoxPedirDatosTecnicos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxPedirDatosTecnicos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkBoxPedirDatosTecnicos.Location = New System.Drawing.Point(472, 54)
        Me.checkBoxPedirDatosTecnicos.Name = "checkBoxPedirDatosTecnicos"
        Me.checkBoxPedirDatosTecnicos.ResourceKeyForTooltip = Nothing
        Me.checkBoxPedirDatosTecnicos.Size = New System.Drawing.Size(30, 16)
        Me.checkBoxPedirDatosTecnicos.TabIndex = 266
        Me.checkBoxPedirDatosTecnicos.Visible = False

        Me.checkBoxPedirDatosEconomicos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxPedirDatosEconomicos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkBoxPedirDatosEconomicos.Location = New System.Drawing.Point(472, 73)
        Me.checkBoxPedirDatosEconomicos.Name = "checkBoxPedirDatosEconomicos"
        Me.checkBoxPedirDatosEconomicos.ResourceKeyForTooltip = Nothing
        Me.checkBoxPedirDatosEconomicos.Size = New System.Drawing.Size(30, 16)
        Me.checkBoxPedirDatosEconomicos.TabIndex = 267
        Me.checkBoxPedirDatosEconomicos.Visible = False

        Me.LabelPedirDatosTecnicos.AllowChangeColor = False
        Me.LabelPedirDatosTecnicos.BackColor = System.Drawing.SystemColors.Window
        Me.LabelPedirDatosTecnicos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelPedirDatosTecnicos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelPedirDatosTecnicos.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.LabelPedirDatosTecnicos.Location = New System.Drawing.Point(390, 53)
        Me.LabelPedirDatosTecnicos.Multiline = True
        Me.LabelPedirDatosTecnicos.Name = "LabelPedirDatosTecnicos"
        Me.LabelPedirDatosTecnicos.ReadOnly = True
        Me.LabelPedirDatosTecnicos.ResourceKeyForTooltip = Nothing
        Me.LabelPedirDatosTecnicos.Size = New System.Drawing.Size(73, 20)
        Me.LabelPedirDatosTecnicos.TabIndex = 268
        Me.LabelPedirDatosTecnicos.TabStop = False
        Me.LabelPedirDatosTecnicos.Text = "Pedir datos tecnicos al introducir nuevo documento"
        Me.LabelPedirDatosTecnicos.Visible = False

        Me.LabelPedirDatosEconomicos.AllowChangeColor = False
        Me.LabelPedirDatosEconomicos.BackColor = System.Drawing.SystemColors.Window
        Me.LabelPedirDatosEconomicos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelPedirDatosEconomicos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelPedirDatosEconomicos.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.LabelPedirDatosEconomicos.Location = New System.Drawing.Point(390, 69)
        Me.LabelPedirDatosEconomicos.Multiline = True
        Me.LabelPedirDatosEconomicos.Name = "LabelPedirDatosEconomicos"
        Me.LabelPedirDatosEconomicos.ReadOnly = True
        Me.LabelPedirDatosEconomicos.ResourceKeyForTooltip = Nothing
        Me.LabelPedirDatosEconomicos.Size = New System.Drawing.Size(84, 16)
        Me.LabelPedirDatosEconomicos.TabIndex = 269
        Me.LabelPedirDatosEconomicos.TabStop = False
        Me.LabelPedirDatosEconomicos.Text = "Pedir datos economicos al introducir nuevo documento"
        Me.LabelPedirDatosEconomicos.Visible = False

        Me.WinlabelIdioma.AllowChangeColor = False
        Me.WinlabelIdioma.BackColor = System.Drawing.SystemColors.Window
        Me.WinlabelIdioma.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinlabelIdioma.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinlabelIdioma.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinlabelIdioma.Location = New System.Drawing.Point(17, 23)
        Me.WinlabelIdioma.Multiline = True
        Me.WinlabelIdioma.Name = "WinlabelIdioma"
        Me.WinlabelIdioma.ReadOnly = True
        Me.WinlabelIdioma.ResourceKeyForTooltip = Nothing
        Me.WinlabelIdioma.Size = New System.Drawing.Size(238, 20)
        Me.WinlabelIdioma.TabIndex = 271
        Me.WinlabelIdioma.TabStop = False
        Me.WinlabelIdioma.Text = "Idioma predefinido de aplicación"

        Me.ComboBoxIdioma.AllowChangeColor = False
        Me.ComboBoxIdioma.AutoComplete = True
        Me.ComboBoxIdioma.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboBoxIdioma.DisplayMember = Nothing
        Me.ComboBoxIdioma.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxIdioma.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboBoxIdioma.ItemHeight = 16
        Me.ComboBoxIdioma.Location = New System.Drawing.Point(261, 23)
        Me.ComboBoxIdioma.Name = "ComboBoxIdioma"
        Me.ComboBoxIdioma.ResourceKeyForTooltip = Nothing
        Me.ComboBoxIdioma.Size = New System.Drawing.Size(243, 24)
        Me.ComboBoxIdioma.TabIndex = 3
        Me.ComboBoxIdioma.TextoPrimerElemento = ""
        Me.ComboBoxIdioma.ValueMember = Nothing

        Me.winLabelModoPago.AllowChangeColor = False
        Me.winLabelModoPago.BackColor = System.Drawing.SystemColors.Window
        Me.winLabelModoPago.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.winLabelModoPago.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.winLabelModoPago.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.winLabelModoPago.Location = New System.Drawing.Point(373, 152)
        Me.winLabelModoPago.Multiline = True
        Me.winLabelModoPago.Name = "winLabelModoPago"
        Me.winLabelModoPago.ReadOnly = True
        Me.winLabelModoPago.ResourceKeyForTooltip = Nothing
        Me.winLabelModoPago.Size = New System.Drawing.Size(64, 16)
        Me.winLabelModoPago.TabIndex = 273
        Me.winLabelModoPago.TabStop = False
        Me.winLabelModoPago.Text = "Tipo pago"
        Me.winLabelModoPago.Visible = False

        Me.ComboBoxTipoPago.AllowChangeColor = False
        Me.ComboBoxTipoPago.AutoComplete = True
        Me.ComboBoxTipoPago.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboBoxTipoPago.DisplayMember = Nothing
        Me.ComboBoxTipoPago.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxTipoPago.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboBoxTipoPago.ItemHeight = 16
        Me.ComboBoxTipoPago.Location = New System.Drawing.Point(443, 149)
        Me.ComboBoxTipoPago.Name = "ComboBoxTipoPago"
        Me.ComboBoxTipoPago.ResourceKeyForTooltip = Nothing
        Me.ComboBoxTipoPago.Size = New System.Drawing.Size(40, 24)
        Me.ComboBoxTipoPago.TabIndex = 272
        Me.ComboBoxTipoPago.TextoPrimerElemento = ""
        Me.ComboBoxTipoPago.ValueMember = Nothing
        Me.ComboBoxTipoPago.Visible = False

        Me.LabelColumnasIncidencias.AllowChangeColor = False
        Me.LabelColumnasIncidencias.BackColor = System.Drawing.SystemColors.Window
        Me.LabelColumnasIncidencias.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelColumnasIncidencias.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelColumnasIncidencias.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.LabelColumnasIncidencias.Location = New System.Drawing.Point(17, 220)
        Me.LabelColumnasIncidencias.Multiline = True
        Me.LabelColumnasIncidencias.Name = "LabelColumnasIncidencias"
        Me.LabelColumnasIncidencias.ReadOnly = True
        Me.LabelColumnasIncidencias.ResourceKeyForTooltip = Nothing
        Me.LabelColumnasIncidencias.Size = New System.Drawing.Size(239, 22)
        Me.LabelColumnasIncidencias.TabIndex = 277
        Me.LabelColumnasIncidencias.TabStop = False
        Me.LabelColumnasIncidencias.Text = "Columnas en catálogo de incidencias"

        Me.ComboBoxColumnasIncidencias.AllowChangeColor = False
        Me.ComboBoxColumnasIncidencias.AutoComplete = True
        Me.ComboBoxColumnasIncidencias.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboBoxColumnasIncidencias.DisplayMember = Nothing
        Me.ComboBoxColumnasIncidencias.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxColumnasIncidencias.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboBoxColumnasIncidencias.ItemHeight = 16
        Me.ComboBoxColumnasIncidencias.Items.AddRange(New Object() {"2", "3"})
        Me.ComboBoxColumnasIncidencias.Location = New System.Drawing.Point(261, 218)
        Me.ComboBoxColumnasIncidencias.Name = "ComboBoxColumnasIncidencias"
        Me.ComboBoxColumnasIncidencias.ResourceKeyForTooltip = Nothing
        Me.ComboBoxColumnasIncidencias.Size = New System.Drawing.Size(38, 24)
        Me.ComboBoxColumnasIncidencias.TabIndex = 8
        Me.ComboBoxColumnasIncidencias.TextoPrimerElemento = ""
        Me.ComboBoxColumnasIncidencias.ValueMember = Nothing

        Me.ComboBoxAlmacenes.AllowChangeColor = False
        Me.ComboBoxAlmacenes.AutoComplete = True
        Me.ComboBoxAlmacenes.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboBoxAlmacenes.DisplayMember = Nothing
        Me.ComboBoxAlmacenes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxAlmacenes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboBoxAlmacenes.ItemHeight = 16
        Me.ComboBoxAlmacenes.Items.AddRange(New Object() {"2", "3"})
        Me.ComboBoxAlmacenes.Location = New System.Drawing.Point(188, 62)
        Me.ComboBoxAlmacenes.Name = "ComboBoxAlmacenes"
        Me.ComboBoxAlmacenes.ResourceKeyForTooltip = Nothing
        Me.ComboBoxAlmacenes.Size = New System.Drawing.Size(80, 24)
        Me.ComboBoxAlmacenes.TabIndex = 1
        Me.ComboBoxAlmacenes.TextoPrimerElemento = ""
        Me.ComboBoxAlmacenes.ValueMember = Nothing

        Me.labelAlmacen.AllowChangeColor = False
        Me.labelAlmacen.BackColor = System.Drawing.SystemColors.Window
        Me.labelAlmacen.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAlmacen.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelAlmacen.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelAlmacen.Location = New System.Drawing.Point(14, 62)
        Me.labelAlmacen.Multiline = True
        Me.labelAlmacen.Name = "labelAlmacen"
        Me.labelAlmacen.ReadOnly = True
        Me.labelAlmacen.ResourceKeyForTooltip = Nothing
        Me.labelAlmacen.Size = New System.Drawing.Size(168, 20)
        Me.labelAlmacen.TabIndex = 279
        Me.labelAlmacen.TabStop = False
        Me.labelAlmacen.Text = "Almacen doc. en papel"

        Me.ComboBoxExpRecientes.AllowChangeColor = False
        Me.ComboBoxExpRecientes.AutoComplete = True
        Me.ComboBoxExpRecientes.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboBoxExpRecientes.DisplayMember = Nothing
        Me.ComboBoxExpRecientes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxExpRecientes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboBoxExpRecientes.ItemHeight = 16
        Me.ComboBoxExpRecientes.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.ComboBoxExpRecientes.Location = New System.Drawing.Point(261, 63)
        Me.ComboBoxExpRecientes.Name = "ComboBoxExpRecientes"
        Me.ComboBoxExpRecientes.ResourceKeyForTooltip = Nothing
        Me.ComboBoxExpRecientes.Size = New System.Drawing.Size(80, 24)
        Me.ComboBoxExpRecientes.TabIndex = 4
        Me.ComboBoxExpRecientes.TextoPrimerElemento = ""
        Me.ComboBoxExpRecientes.ValueMember = Nothing

        Me.LabelExpRecientes.AllowChangeColor = False
        Me.LabelExpRecientes.BackColor = System.Drawing.SystemColors.Window
        Me.LabelExpRecientes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelExpRecientes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelExpRecientes.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.LabelExpRecientes.Location = New System.Drawing.Point(17, 63)
        Me.LabelExpRecientes.Multiline = True
        Me.LabelExpRecientes.Name = "LabelExpRecientes"
        Me.LabelExpRecientes.ReadOnly = True
        Me.LabelExpRecientes.ResourceKeyForTooltip = Nothing
        Me.LabelExpRecientes.Size = New System.Drawing.Size(239, 20)
        Me.LabelExpRecientes.TabIndex = 281
        Me.LabelExpRecientes.TabStop = False
        Me.LabelExpRecientes.Text = "Expedientes recientes en pantalla inicio"

        Me.labelVerExplorador.AllowChangeColor = False
        Me.labelVerExplorador.BackColor = System.Drawing.SystemColors.Window
        Me.labelVerExplorador.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelVerExplorador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelVerExplorador.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelVerExplorador.Location = New System.Drawing.Point(17, 100)
        Me.labelVerExplorador.Multiline = True
        Me.labelVerExplorador.Name = "labelVerExplorador"
        Me.labelVerExplorador.ReadOnly = True
        Me.labelVerExplorador.ResourceKeyForTooltip = Nothing
        Me.labelVerExplorador.Size = New System.Drawing.Size(241, 21)
        Me.labelVerExplorador.TabIndex = 284
        Me.labelVerExplorador.TabStop = False
        Me.labelVerExplorador.Text = "Ver Explorador Exp. al iniciar aplicación"

        Me.CheckBoxVerExplorador.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxVerExplorador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxVerExplorador.Location = New System.Drawing.Point(264, 101)
        Me.CheckBoxVerExplorador.Name = "CheckBoxVerExplorador"
        Me.CheckBoxVerExplorador.ResourceKeyForTooltip = Nothing
        Me.CheckBoxVerExplorador.Size = New System.Drawing.Size(56, 17)
        Me.CheckBoxVerExplorador.TabIndex = 5

        Me.comboBoxOrdenExplorador.AllowChangeColor = False
        Me.comboBoxOrdenExplorador.AutoComplete = True
        Me.comboBoxOrdenExplorador.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboBoxOrdenExplorador.DisplayMember = Nothing
        Me.comboBoxOrdenExplorador.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBoxOrdenExplorador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboBoxOrdenExplorador.ItemHeight = 16
        Me.comboBoxOrdenExplorador.Items.AddRange(New Object() {"Ultima Modificacion de Expediente", "Entrada de Expediente"})
        Me.comboBoxOrdenExplorador.Location = New System.Drawing.Point(261, 127)
        Me.comboBoxOrdenExplorador.Name = "comboBoxOrdenExplorador"
        Me.comboBoxOrdenExplorador.ResourceKeyForTooltip = Nothing
        Me.comboBoxOrdenExplorador.Size = New System.Drawing.Size(243, 24)
        Me.comboBoxOrdenExplorador.TabIndex = 6
        Me.comboBoxOrdenExplorador.TextoPrimerElemento = ""
        Me.comboBoxOrdenExplorador.ValueMember = Nothing

        Me.labelOrdenExplorador.AllowChangeColor = False
        Me.labelOrdenExplorador.BackColor = System.Drawing.SystemColors.Window
        Me.labelOrdenExplorador.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelOrdenExplorador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelOrdenExplorador.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelOrdenExplorador.Location = New System.Drawing.Point(76, 128)
        Me.labelOrdenExplorador.Multiline = True
        Me.labelOrdenExplorador.Name = "labelOrdenExplorador"
        Me.labelOrdenExplorador.ReadOnly = True
        Me.labelOrdenExplorador.ResourceKeyForTooltip = Nothing
        Me.labelOrdenExplorador.Size = New System.Drawing.Size(168, 20)
        Me.labelOrdenExplorador.TabIndex = 285
        Me.labelOrdenExplorador.TabStop = False
        Me.labelOrdenExplorador.Text = "Ordenar Explorador Exp por"
        Me.labelOrdenExplorador.TextAlign = System.Windows.Forms.HorizontalAlignment.Right

        Me.labelColor.AllowChangeColor = False
        Me.labelColor.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.labelColor.BackColor = System.Drawing.SystemColors.Window
        Me.labelColor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelColor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColor.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelColor.Location = New System.Drawing.Point(91, 296)
        Me.labelColor.Multiline = True
        Me.labelColor.Name = "labelColor"
        Me.labelColor.ReadOnly = True
        Me.labelColor.ResourceKeyForTooltip = Nothing
        Me.labelColor.Size = New System.Drawing.Size(167, 20)
        Me.labelColor.TabIndex = 287
        Me.labelColor.TabStop = False
        Me.labelColor.Text = "Color principal de aplicación"

        Me.buttonColorPanelIzq.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.buttonColorPanelIzq.CausesValidation = False
        Me.buttonColorPanelIzq.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorPanelIzq.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorPanelIzq.Location = New System.Drawing.Point(337, 296)
        Me.buttonColorPanelIzq.Name = "buttonColorPanelIzq"
        Me.buttonColorPanelIzq.ResourceKeyForBgImage = Nothing
        Me.buttonColorPanelIzq.ResourceKeyForTooltip = Nothing
        Me.buttonColorPanelIzq.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorPanelIzq.TabIndex = 11

        Me.labelColorPanelIzq.AllowChangeColor = False
        Me.labelColorPanelIzq.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.labelColorPanelIzq.BackColor = System.Drawing.SystemColors.Window
        Me.labelColorPanelIzq.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelColorPanelIzq.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColorPanelIzq.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelColorPanelIzq.Location = New System.Drawing.Point(261, 296)
        Me.labelColorPanelIzq.Multiline = True
        Me.labelColorPanelIzq.Name = "labelColorPanelIzq"
        Me.labelColorPanelIzq.ReadOnly = True
        Me.labelColorPanelIzq.ResourceKeyForTooltip = Nothing
        Me.labelColorPanelIzq.Size = New System.Drawing.Size(76, 24)
        Me.labelColorPanelIzq.TabIndex = 10
        Me.labelColorPanelIzq.TabStop = False

        Me.buttonValoresIniciales.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.buttonValoresIniciales.CausesValidation = False
        Me.buttonValoresIniciales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonValoresIniciales.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonValoresIniciales.Location = New System.Drawing.Point(372, 296)
        Me.buttonValoresIniciales.Name = "buttonValoresIniciales"
        Me.buttonValoresIniciales.ResourceKeyForBgImage = Nothing
        Me.buttonValoresIniciales.ResourceKeyForTooltip = Nothing
        Me.buttonValoresIniciales.Size = New System.Drawing.Size(132, 24)
        Me.buttonValoresIniciales.TabIndex = 12
        Me.buttonValoresIniciales.Text = "Restaurar color inicial"

        Me.ComboBoxMesesAtrasFechaExplorador.AllowChangeColor = False
        Me.ComboBoxMesesAtrasFechaExplorador.AutoComplete = True
        Me.ComboBoxMesesAtrasFechaExplorador.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboBoxMesesAtrasFechaExplorador.DisplayMember = Nothing
        Me.ComboBoxMesesAtrasFechaExplorador.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxMesesAtrasFechaExplorador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboBoxMesesAtrasFechaExplorador.ItemHeight = 16
        Me.ComboBoxMesesAtrasFechaExplorador.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "18", "24", "36", "48", "60", "72", "84", "96", "108", "120", "132", "144", "156", "168", "180", ""})
        Me.ComboBoxMesesAtrasFechaExplorador.Location = New System.Drawing.Point(261, 154)
        Me.ComboBoxMesesAtrasFechaExplorador.Name = "ComboBoxMesesAtrasFechaExplorador"
        Me.ComboBoxMesesAtrasFechaExplorador.ResourceKeyForTooltip = Nothing
        Me.ComboBoxMesesAtrasFechaExplorador.Size = New System.Drawing.Size(80, 24)
        Me.ComboBoxMesesAtrasFechaExplorador.TabIndex = 7
        Me.ComboBoxMesesAtrasFechaExplorador.TextoPrimerElemento = ""
        Me.ComboBoxMesesAtrasFechaExplorador.ValueMember = Nothing

        Me.labelUltimosMeses.AllowChangeColor = False
        Me.labelUltimosMeses.BackColor = System.Drawing.SystemColors.Window
        Me.labelUltimosMeses.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelUltimosMeses.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelUltimosMeses.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelUltimosMeses.Location = New System.Drawing.Point(76, 154)
        Me.labelUltimosMeses.Multiline = True
        Me.labelUltimosMeses.Name = "labelUltimosMeses"
        Me.labelUltimosMeses.ReadOnly = True
        Me.labelUltimosMeses.ResourceKeyForTooltip = Nothing
        Me.labelUltimosMeses.Size = New System.Drawing.Size(168, 20)
        Me.labelUltimosMeses.TabIndex = 297
        Me.labelUltimosMeses.TabStop = False
        Me.labelUltimosMeses.Text = "Mostrar Exp. de  últimos"
        Me.labelUltimosMeses.TextAlign = System.Windows.Forms.HorizontalAlignment.Right

        Me.labelMeses.AllowChangeColor = False
        Me.labelMeses.BackColor = System.Drawing.SystemColors.Window
        Me.labelMeses.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMeses.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelMeses.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelMeses.Location = New System.Drawing.Point(341, 154)
        Me.labelMeses.Multiline = True
        Me.labelMeses.Name = "labelMeses"
        Me.labelMeses.ReadOnly = True
        Me.labelMeses.ResourceKeyForTooltip = Nothing
        Me.labelMeses.Size = New System.Drawing.Size(127, 20)
        Me.labelMeses.TabIndex = 299
        Me.labelMeses.TabStop = False
        Me.labelMeses.Text = "meses"

        Me.labelDescargaAdministracion.AllowChangeColor = False
        Me.labelDescargaAdministracion.BackColor = System.Drawing.SystemColors.Window
        Me.labelDescargaAdministracion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDescargaAdministracion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDescargaAdministracion.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelDescargaAdministracion.Location = New System.Drawing.Point(14, 23)
        Me.labelDescargaAdministracion.Multiline = True
        Me.labelDescargaAdministracion.Name = "labelDescargaAdministracion"
        Me.labelDescargaAdministracion.ReadOnly = True
        Me.labelDescargaAdministracion.ResourceKeyForTooltip = Nothing
        Me.labelDescargaAdministracion.Size = New System.Drawing.Size(469, 32)
        Me.labelDescargaAdministracion.TabIndex = 301
        Me.labelDescargaAdministracion.TabStop = False
        Me.labelDescargaAdministracion.Text = "Activar por defecto Envío á Administración do Traballo ( para Concellos adscritos ó sistema )"

        Me.CheckBoxDescargaAdministracion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxDescargaAdministracion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxDescargaAdministracion.Location = New System.Drawing.Point(488, 25)
        Me.CheckBoxDescargaAdministracion.Name = "CheckBoxDescargaAdministracion"
        Me.CheckBoxDescargaAdministracion.ResourceKeyForTooltip = Nothing
        Me.CheckBoxDescargaAdministracion.Size = New System.Drawing.Size(28, 16)
        Me.CheckBoxDescargaAdministracion.TabIndex = 0

        Me.WinLabelresena.AllowChangeColor = False
        Me.WinLabelresena.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelresena.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelresena.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelresena.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelresena.Location = New System.Drawing.Point(14, 100)
        Me.WinLabelresena.Multiline = True
        Me.WinLabelresena.Name = "WinLabelresena"
        Me.WinLabelresena.ReadOnly = True
        Me.WinLabelresena.ResourceKeyForTooltip = Nothing
        Me.WinLabelresena.Size = New System.Drawing.Size(167, 20)
        Me.WinLabelresena.TabIndex = 275
        Me.WinLabelresena.TabStop = False
        Me.WinLabelresena.Text = "Resena"

        Me.TextBoxResena.AllowChangeColor = False
        Me.TextBoxResena.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxResena.DecimalNumber = 0.0R
        Me.TextBoxResena.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxResena.Location = New System.Drawing.Point(188, 100)
        Me.TextBoxResena.MaxLength = 250
        Me.TextBoxResena.Name = "TextBoxResena"
        Me.TextBoxResena.NumberOfDecimalDigits = 2
        Me.TextBoxResena.ResourceKeyForTooltip = Nothing
        Me.TextBoxResena.Size = New System.Drawing.Size(312, 24)
        Me.TextBoxResena.StoreDecimalNumber = False
        Me.TextBoxResena.TabIndex = 2
        Me.TextBoxResena.Visible = False

        Me.LabelMostrarConfirmaciónIncorporacionArchivos.AllowChangeColor = False
        Me.LabelMostrarConfirmaciónIncorporacionArchivos.BackColor = System.Drawing.SystemColors.Window
        Me.LabelMostrarConfirmaciónIncorporacionArchivos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelMostrarConfirmaciónIncorporacionArchivos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelMostrarConfirmaciónIncorporacionArchivos.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.LabelMostrarConfirmaciónIncorporacionArchivos.Location = New System.Drawing.Point(390, 83)
        Me.LabelMostrarConfirmaciónIncorporacionArchivos.Multiline = True
        Me.LabelMostrarConfirmaciónIncorporacionArchivos.Name = "LabelMostrarConfirmaciónIncorporacionArchivos"
        Me.LabelMostrarConfirmaciónIncorporacionArchivos.ReadOnly = True
        Me.LabelMostrarConfirmaciónIncorporacionArchivos.ResourceKeyForTooltip = Nothing
        Me.LabelMostrarConfirmaciónIncorporacionArchivos.Size = New System.Drawing.Size(115, 17)
        Me.LabelMostrarConfirmaciónIncorporacionArchivos.TabIndex = 303
        Me.LabelMostrarConfirmaciónIncorporacionArchivos.TabStop = False
        Me.LabelMostrarConfirmaciónIncorporacionArchivos.Text = "Mostrar pantalla de Confirmación de Incorporación de archivos"
        Me.LabelMostrarConfirmaciónIncorporacionArchivos.Visible = False

        Me.CheckBoxMostrarConfirmacionArchivos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxMostrarConfirmacionArchivos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxMostrarConfirmacionArchivos.Location = New System.Drawing.Point(497, 83)
        Me.CheckBoxMostrarConfirmacionArchivos.Name = "CheckBoxMostrarConfirmacionArchivos"
        Me.CheckBoxMostrarConfirmacionArchivos.ResourceKeyForTooltip = Nothing
        Me.CheckBoxMostrarConfirmacionArchivos.Size = New System.Drawing.Size(19, 16)
        Me.CheckBoxMostrarConfirmacionArchivos.TabIndex = 302
        Me.CheckBoxMostrarConfirmacionArchivos.Visible = False

        Me.WinComboBoxSelloBackGround.AllowChangeColor = False
        Me.WinComboBoxSelloBackGround.AutoComplete = True
        Me.WinComboBoxSelloBackGround.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinComboBoxSelloBackGround.DisplayMember = Nothing
        Me.WinComboBoxSelloBackGround.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxSelloBackGround.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxSelloBackGround.ItemHeight = 16
        Me.WinComboBoxSelloBackGround.Items.AddRange(New Object() {"Si", "No"})
        Me.WinComboBoxSelloBackGround.Location = New System.Drawing.Point(436, 135)
        Me.WinComboBoxSelloBackGround.Name = "WinComboBoxSelloBackGround"
        Me.WinComboBoxSelloBackGround.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxSelloBackGround.Size = New System.Drawing.Size(80, 24)
        Me.WinComboBoxSelloBackGround.TabIndex = 305
        Me.WinComboBoxSelloBackGround.TextoPrimerElemento = ""
        Me.WinComboBoxSelloBackGround.ValueMember = Nothing
        Me.WinComboBoxSelloBackGround.Visible = False

        Me.labelSelloBackGround.AllowChangeColor = False
        Me.labelSelloBackGround.BackColor = System.Drawing.SystemColors.Window
        Me.labelSelloBackGround.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelSelloBackGround.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelSelloBackGround.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelSelloBackGround.Location = New System.Drawing.Point(373, 135)
        Me.labelSelloBackGround.Multiline = True
        Me.labelSelloBackGround.Name = "labelSelloBackGround"
        Me.labelSelloBackGround.ReadOnly = True
        Me.labelSelloBackGround.ResourceKeyForTooltip = Nothing
        Me.labelSelloBackGround.Size = New System.Drawing.Size(71, 20)
        Me.labelSelloBackGround.TabIndex = 304
        Me.labelSelloBackGround.TabStop = False
        Me.labelSelloBackGround.Text = "Sello como marca de agua"
        Me.labelSelloBackGround.Visible = False

        Me.ComboTipoEstructura.AllowChangeColor = False
        Me.ComboTipoEstructura.AutoComplete = True
        Me.ComboTipoEstructura.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboTipoEstructura.DisplayMember = Nothing
        Me.ComboTipoEstructura.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboTipoEstructura.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboTipoEstructura.ItemHeight = 16
        Me.ComboTipoEstructura.Items.AddRange(New Object() {"Guiada", "Non guiada", "Preguntar en cada traballo"})
        Me.ComboTipoEstructura.Location = New System.Drawing.Point(188, 138)
        Me.ComboTipoEstructura.Name = "ComboTipoEstructura"
        Me.ComboTipoEstructura.ResourceKeyForTooltip = Nothing
        Me.ComboTipoEstructura.Size = New System.Drawing.Size(212, 24)
        Me.ComboTipoEstructura.TabIndex = 307
        Me.ComboTipoEstructura.TextoPrimerElemento = ""
        Me.ComboTipoEstructura.ValueMember = Nothing

        Me.LabelTipoEstructura.AllowChangeColor = False
        Me.LabelTipoEstructura.BackColor = System.Drawing.SystemColors.Window
        Me.LabelTipoEstructura.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelTipoEstructura.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelTipoEstructura.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.LabelTipoEstructura.Location = New System.Drawing.Point(14, 138)
        Me.LabelTipoEstructura.Multiline = True
        Me.LabelTipoEstructura.Name = "LabelTipoEstructura"
        Me.LabelTipoEstructura.ReadOnly = True
        Me.LabelTipoEstructura.ResourceKeyForTooltip = Nothing
        Me.LabelTipoEstructura.Size = New System.Drawing.Size(176, 20)
        Me.LabelTipoEstructura.TabIndex = 306
        Me.LabelTipoEstructura.TabStop = False
        Me.LabelTipoEstructura.Text = "Modalidad de Estructura Doc."

        Me.groupPresentacion.AllowChangeColor = False
        Me.groupPresentacion.Controls.Add(Me.comboboxLineasVisado)
        Me.groupPresentacion.Controls.Add(Me.labellineasvisado)
        Me.groupPresentacion.Controls.Add(Me.LabelAnexarCodigoExpediente)
        Me.groupPresentacion.Controls.Add(Me.checkBoxPromotor)
        Me.groupPresentacion.Controls.Add(Me.checkboxMunicipio)
        Me.groupPresentacion.Controls.Add(Me.CheckBoxTitulo)
        Me.groupPresentacion.Controls.Add(Me.ComboBoxModoPresentacionTrabajos)
        Me.groupPresentacion.Controls.Add(Me.labelPresentacionTrabajos)
        Me.groupPresentacion.Controls.Add(Me.CheckBoxVerExplorador)
        Me.groupPresentacion.Controls.Add(Me.labelColorPanelIzq)
        Me.groupPresentacion.Controls.Add(Me.LabelExpRecientes)
        Me.groupPresentacion.Controls.Add(Me.labelMeses)
        Me.groupPresentacion.Controls.Add(Me.labelColor)
        Me.groupPresentacion.Controls.Add(Me.ComboBoxMesesAtrasFechaExplorador)
        Me.groupPresentacion.Controls.Add(Me.buttonColorPanelIzq)
        Me.groupPresentacion.Controls.Add(Me.labelUltimosMeses)
        Me.groupPresentacion.Controls.Add(Me.buttonValoresIniciales)
        Me.groupPresentacion.Controls.Add(Me.comboBoxOrdenExplorador)
        Me.groupPresentacion.Controls.Add(Me.ComboBoxIdioma)
        Me.groupPresentacion.Controls.Add(Me.labelOrdenExplorador)
        Me.groupPresentacion.Controls.Add(Me.WinlabelIdioma)
        Me.groupPresentacion.Controls.Add(Me.ComboBoxExpRecientes)
        Me.groupPresentacion.Controls.Add(Me.LabelColumnasIncidencias)
        Me.groupPresentacion.Controls.Add(Me.ComboBoxColumnasIncidencias)
        Me.groupPresentacion.Controls.Add(Me.labelVerExplorador)
        Me.groupPresentacion.enabled = True
        Me.groupPresentacion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupPresentacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupPresentacion.Location = New System.Drawing.Point(12, 194)
        Me.groupPresentacion.Name = "groupPresentacion"
        Me.groupPresentacion.Size = New System.Drawing.Size(525, 335)
        Me.groupPresentacion.TabIndex = 308
        Me.groupPresentacion.TabStop = False
        Me.groupPresentacion.text = "Presentación"
        Me.groupPresentacion.text = "Presentación"
        Me.groupPresentacion.UseLabelTitle = True

        Me.comboboxLineasVisado.AllowChangeColor = False
        Me.comboboxLineasVisado.AutoComplete = True
        Me.comboboxLineasVisado.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboboxLineasVisado.DisplayMember = Nothing
        Me.comboboxLineasVisado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboboxLineasVisado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboboxLineasVisado.ItemHeight = 16
        Me.comboboxLineasVisado.Items.AddRange(New Object() {"1", "2"})
        Me.comboboxLineasVisado.Location = New System.Drawing.Point(464, 218)
        Me.comboboxLineasVisado.Name = "comboboxLineasVisado"
        Me.comboboxLineasVisado.ResourceKeyForTooltip = Nothing
        Me.comboboxLineasVisado.Size = New System.Drawing.Size(38, 24)
        Me.comboboxLineasVisado.TabIndex = 306
        Me.comboboxLineasVisado.TextoPrimerElemento = ""
        Me.comboboxLineasVisado.ValueMember = Nothing
        Me.comboboxLineasVisado.Visible = False

        Me.labellineasvisado.AllowChangeColor = False
        Me.labellineasvisado.BackColor = System.Drawing.SystemColors.Window
        Me.labellineasvisado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labellineasvisado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labellineasvisado.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labellineasvisado.Location = New System.Drawing.Point(314, 220)
        Me.labellineasvisado.Multiline = True
        Me.labellineasvisado.Name = "labellineasvisado"
        Me.labellineasvisado.ReadOnly = True
        Me.labellineasvisado.ResourceKeyForTooltip = Nothing
        Me.labellineasvisado.Size = New System.Drawing.Size(149, 22)
        Me.labellineasvisado.TabIndex = 305
        Me.labellineasvisado.TabStop = False
        Me.labellineasvisado.Text = "Lineas en fila X. Tramit:"
        Me.labellineasvisado.Visible = False

        Me.LabelAnexarCodigoExpediente.AllowChangeColor = False
        Me.LabelAnexarCodigoExpediente.BackColor = System.Drawing.SystemColors.Window
        Me.LabelAnexarCodigoExpediente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelAnexarCodigoExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelAnexarCodigoExpediente.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.LabelAnexarCodigoExpediente.Location = New System.Drawing.Point(40, 184)
        Me.LabelAnexarCodigoExpediente.Multiline = True
        Me.LabelAnexarCodigoExpediente.Name = "LabelAnexarCodigoExpediente"
        Me.LabelAnexarCodigoExpediente.ReadOnly = True
        Me.LabelAnexarCodigoExpediente.ResourceKeyForTooltip = Nothing
        Me.LabelAnexarCodigoExpediente.Size = New System.Drawing.Size(204, 20)
        Me.LabelAnexarCodigoExpediente.TabIndex = 304
        Me.LabelAnexarCodigoExpediente.TabStop = False
        Me.LabelAnexarCodigoExpediente.Text = "Anexar ao Código de Expediente"
        Me.LabelAnexarCodigoExpediente.TextAlign = System.Windows.Forms.HorizontalAlignment.Right

        Me.checkBoxPromotor.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxPromotor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkBoxPromotor.Location = New System.Drawing.Point(406, 185)
        Me.checkBoxPromotor.Name = "checkBoxPromotor"
        Me.checkBoxPromotor.ResourceKeyForTooltip = Nothing
        Me.checkBoxPromotor.Size = New System.Drawing.Size(77, 17)
        Me.checkBoxPromotor.TabIndex = 303
        Me.checkBoxPromotor.Text = "Promotor"

        Me.checkboxMunicipio.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkboxMunicipio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkboxMunicipio.Location = New System.Drawing.Point(323, 184)
        Me.checkboxMunicipio.Name = "checkboxMunicipio"
        Me.checkboxMunicipio.ResourceKeyForTooltip = Nothing
        Me.checkboxMunicipio.Size = New System.Drawing.Size(77, 17)
        Me.checkboxMunicipio.TabIndex = 302
        Me.checkboxMunicipio.Text = "Municipio"

        Me.CheckBoxTitulo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxTitulo.Location = New System.Drawing.Point(261, 184)
        Me.CheckBoxTitulo.Name = "CheckBoxTitulo"
        Me.CheckBoxTitulo.ResourceKeyForTooltip = Nothing
        Me.CheckBoxTitulo.Size = New System.Drawing.Size(56, 17)
        Me.CheckBoxTitulo.TabIndex = 301
        Me.CheckBoxTitulo.Text = "Titulo"

        Me.ComboBoxModoPresentacionTrabajos.AllowChangeColor = False
        Me.ComboBoxModoPresentacionTrabajos.AutoComplete = True
        Me.ComboBoxModoPresentacionTrabajos.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboBoxModoPresentacionTrabajos.DisplayMember = Nothing
        Me.ComboBoxModoPresentacionTrabajos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxModoPresentacionTrabajos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboBoxModoPresentacionTrabajos.ItemHeight = 16
        Me.ComboBoxModoPresentacionTrabajos.Items.AddRange(New Object() {"En flotante", "En solapa"})
        Me.ComboBoxModoPresentacionTrabajos.Location = New System.Drawing.Point(261, 256)
        Me.ComboBoxModoPresentacionTrabajos.Name = "ComboBoxModoPresentacionTrabajos"
        Me.ComboBoxModoPresentacionTrabajos.ResourceKeyForTooltip = Nothing
        Me.ComboBoxModoPresentacionTrabajos.Size = New System.Drawing.Size(124, 24)
        Me.ComboBoxModoPresentacionTrabajos.TabIndex = 9
        Me.ComboBoxModoPresentacionTrabajos.TextoPrimerElemento = ""
        Me.ComboBoxModoPresentacionTrabajos.ValueMember = Nothing

        Me.labelPresentacionTrabajos.AllowChangeColor = False
        Me.labelPresentacionTrabajos.BackColor = System.Drawing.SystemColors.Window
        Me.labelPresentacionTrabajos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPresentacionTrabajos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPresentacionTrabajos.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelPresentacionTrabajos.Location = New System.Drawing.Point(17, 256)
        Me.labelPresentacionTrabajos.Multiline = True
        Me.labelPresentacionTrabajos.Name = "labelPresentacionTrabajos"
        Me.labelPresentacionTrabajos.ReadOnly = True
        Me.labelPresentacionTrabajos.ResourceKeyForTooltip = Nothing
        Me.labelPresentacionTrabajos.Size = New System.Drawing.Size(241, 22)
        Me.labelPresentacionTrabajos.TabIndex = 300
        Me.labelPresentacionTrabajos.TabStop = False
        Me.labelPresentacionTrabajos.Text = "Modo presentación ficha del Trabajo"

        Me.GroupBoxFuncionamiento.AllowChangeColor = False
        Me.GroupBoxFuncionamiento.Controls.Add(Me.ComboBoxAlmacenes)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.TextBoxResena)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.labelAlmacen)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.ComboTipoEstructura)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.winLabelModoPago)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.WinLabelresena)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.ComboBoxTipoPago)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.LabelTipoEstructura)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.WinComboBoxSelloBackGround)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.labelSelloBackGround)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.checkBoxPedirDatosEconomicos)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.comboDelegacion)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.WinlabelDelegacionTrabajo)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.winLabelFechaTrabajoAltas)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.dtFechaTrabajoAltas)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.CheckBoxMostrarConfirmacionArchivos)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.labelDescargaAdministracion)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.checkBoxPedirDatosTecnicos)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.CheckBoxDescargaAdministracion)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.LabelPedirDatosTecnicos)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.LabelPedirDatosEconomicos)
        Me.GroupBoxFuncionamiento.Controls.Add(Me.LabelMostrarConfirmaciónIncorporacionArchivos)
        Me.GroupBoxFuncionamiento.enabled = True
        Me.GroupBoxFuncionamiento.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxFuncionamiento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxFuncionamiento.Location = New System.Drawing.Point(12, 8)
        Me.GroupBoxFuncionamiento.Name = "GroupBoxFuncionamiento"
        Me.GroupBoxFuncionamiento.Size = New System.Drawing.Size(522, 176)
        Me.GroupBoxFuncionamiento.TabIndex = 309
        Me.GroupBoxFuncionamiento.TabStop = False
        Me.GroupBoxFuncionamiento.text = "Datos predefinidos"
        Me.GroupBoxFuncionamiento.text = "Datos predefinidos"
        Me.GroupBoxFuncionamiento.UseLabelTitle = True

        Me.buttonAceptar.CausesValidation = False
        Me.buttonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAceptar.Location = New System.Drawing.Point(7, 7)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.ResourceKeyForBgImage = Nothing
        Me.buttonAceptar.ResourceKeyForTooltip = Nothing
        Me.buttonAceptar.Size = New System.Drawing.Size(73, 24)
        Me.buttonAceptar.TabIndex = 13
        Me.buttonAceptar.Text = "Aceptar"

        Me.buttonCancelar.CausesValidation = False
        Me.buttonCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(88, 7)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(73, 24)
        Me.buttonCancelar.TabIndex = 14
        Me.buttonCancelar.Text = "Cancelar"

        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Controls.Add(Me.buttonAceptar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(349, 536)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(168, 39)
        Me.panelBotones.TabIndex = 263

        Me.AcceptButton = Me.buttonAceptar
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.buttonCancelar
        Me.ClientSize = New System.Drawing.Size(548, 584)
        Me.Controls.Add(Me.GroupBoxFuncionamiento)
        Me.Controls.Add(Me.groupPresentacion)
        Me.Controls.Add(Me.panelBotones)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        ' The form's .resx is not among the sources: without it the form keeps the default icon.
        Try
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormValoresTrabajoUsuario"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FormValoresTrabajoUsuario"
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.groupPresentacion, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxFuncionamiento, 0)
        Me.groupPresentacion.ResumeLayout(False)
        Me.groupPresentacion.PerformLayout()
        Me.GroupBoxFuncionamiento.ResumeLayout(False)
        Me.GroupBoxFuncionamiento.PerformLayout()
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
