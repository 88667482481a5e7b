<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormFichaProfesional
    Inherits Gui.Forms.WinForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelBusquedaSencillaProfesionales = New SolteVan.EvlaRex.Entidades.PanelBusquedaSencilla
        Me.ucDatosPersona = New SolteVan.EvlaRex.Entidades.UCDatosPersona
        Me.WinTextBoxPorcentaje = New Gui.Forms.WinTextBox
        Me.WinLabelPorcentaje = New Gui.Forms.WinLabel
        Me.WinLabelTipoProfesional = New Gui.Forms.WinLabel
        Me.WinGroupCaracteristicasEncargante = New Gui.Forms.WinGroupBox
        Me.WinTextBoxNumCol = New Gui.Forms.WinTextBox
        Me.WinComboTipoProfesional = New Gui.Forms.WinComboBox
        Me.WinLabelNumCol = New Gui.Forms.WinLabel
        Me.WinCheckBoxPorcentajeEquitativo = New Gui.Forms.WinCheckBox
        Me.WinGroupDireccionTelefonoMail = New Gui.Forms.WinGroupBox
        Me.WinLabelPiso = New Gui.Forms.WinLabel
        Me.WinLabelNumero = New Gui.Forms.WinLabel
        Me.WinLabelPais = New Gui.Forms.WinLabel
        Me.WinLabelRegion = New Gui.Forms.WinLabel
        Me.WinLabelTipoDomicilio = New Gui.Forms.WinLabel
        Me.WinLabelCodPostal = New Gui.Forms.WinLabel
        Me.WinLabelMunicipio = New Gui.Forms.WinLabel
        Me.WinLabelProvincia = New Gui.Forms.WinLabel
        Me.WinLabelCalle = New Gui.Forms.WinLabel
        Me.WinTextBoxCodPostal = New Gui.Forms.WinTextBox
        Me.WinTextBoxPiso = New Gui.Forms.WinTextBox
        Me.WinTextBoxNumero = New Gui.Forms.WinTextBox
        Me.WinTextBoxCalle = New Gui.Forms.WinTextBox
        Me.WinComboProvincia = New Gui.Forms.WinComboBox
        Me.WinComboTipoDomicilio = New Gui.Forms.WinComboBox
        Me.WinComboRegion = New Gui.Forms.WinComboBox
        Me.WinComboPais = New Gui.Forms.WinComboBox
        Me.WinComboMunicipio = New Gui.Forms.WinComboBox
        Me.WinLabelMail = New Gui.Forms.WinLabel
        Me.WinComboTipoMail = New Gui.Forms.WinComboBox
        Me.WinTextBoxMail = New Gui.Forms.WinTextBox
        Me.WinComboTipoTelefono = New Gui.Forms.WinComboBox
        Me.WinTextBoxTelefono = New Gui.Forms.WinTextBox
        Me.WinLabelTelefono = New Gui.Forms.WinLabel
        Me.WinRoundPanel1 = New Gui.Forms.WinRoundPanel
        Me.WinButtonCancelar = New Gui.Forms.WinButton
        Me.WinButtonAceptar = New Gui.Forms.WinButton
        Me.ucDatosOrganismo = New SolteVan.EvlaRex.Entidades.UCDatosOrganismo
        Me.WinRadioPersona = New Gui.Forms.WinRadioButton
        Me.WinRadioOrganismo = New Gui.Forms.WinRadioButton
        Me.WinGroupCaracteristicasEncargante.SuspendLayout()
        Me.WinGroupDireccionTelefonoMail.SuspendLayout()
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBusquedaSencillaProfesionales
        '
        Me.PanelBusquedaSencillaProfesionales.AllowChangeColor = False
        Me.PanelBusquedaSencillaProfesionales.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.PanelBusquedaSencillaProfesionales.FiltroAdicional = Nothing
        Me.PanelBusquedaSencillaProfesionales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelBusquedaSencillaProfesionales.HabilitaRetornoParaBuscar = False
        Me.PanelBusquedaSencillaProfesionales.Location = New System.Drawing.Point(0, 2)
        Me.PanelBusquedaSencillaProfesionales.Name = "PanelBusquedaSencillaProfesionales"
        Me.PanelBusquedaSencillaProfesionales.Paginar = True
        Me.PanelBusquedaSencillaProfesionales.ResultadosPorPagina = 25
        Me.PanelBusquedaSencillaProfesionales.Size = New System.Drawing.Size(784, 64)
        Me.PanelBusquedaSencillaProfesionales.TabIndex = 0
        '
        'ucDatosPersona
        '
        Me.ucDatosPersona.AllowChangeColor = False
        Me.ucDatosPersona.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.ucDatosPersona.Location = New System.Drawing.Point(8, 84)
        Me.ucDatosPersona.Name = "ucDatosPersona"
        Me.ucDatosPersona.Size = New System.Drawing.Size(768, 160)
        Me.ucDatosPersona.TabIndex = 1
        '
        'WinTextBoxPorcentaje
        '
        Me.WinTextBoxPorcentaje.AllowChangeColor = False
        Me.WinTextBoxPorcentaje.CurrentEditionMode = Gui.EditionModes.Rejilla
        Me.WinTextBoxPorcentaje.DecimalNumber = New Decimal(New Integer() {0, 0, 0, 0})
        Me.WinTextBoxPorcentaje.Enabled = False
        Me.WinTextBoxPorcentaje.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxPorcentaje.Location = New System.Drawing.Point(112, 50)
        Me.WinTextBoxPorcentaje.Name = "WinTextBoxPorcentaje"
        Me.WinTextBoxPorcentaje.NumberOfDecimalDigits = 2
        Me.WinTextBoxPorcentaje.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxPorcentaje.Size = New System.Drawing.Size(72, 24)
        Me.WinTextBoxPorcentaje.StoreDecimalNumber = False
        Me.WinTextBoxPorcentaje.TabIndex = 3
        '
        'WinLabelPorcentaje
        '
        Me.WinLabelPorcentaje.AllowChangeColor = False
        Me.WinLabelPorcentaje.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelPorcentaje.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelPorcentaje.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelPorcentaje.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelPorcentaje.Location = New System.Drawing.Point(40, 50)
        Me.WinLabelPorcentaje.Multiline = True
        Me.WinLabelPorcentaje.Name = "WinLabelPorcentaje"
        Me.WinLabelPorcentaje.ReadOnly = True
        Me.WinLabelPorcentaje.ResourceKeyForTooltip = Nothing
        Me.WinLabelPorcentaje.Size = New System.Drawing.Size(72, 16)
        Me.WinLabelPorcentaje.TabIndex = 2
        Me.WinLabelPorcentaje.TabStop = False
        Me.WinLabelPorcentaje.Text = "Porcentaje:"
        '
        'WinLabelTipoProfesional
        '
        Me.WinLabelTipoProfesional.AllowChangeColor = False
        Me.WinLabelTipoProfesional.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelTipoProfesional.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTipoProfesional.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelTipoProfesional.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelTipoProfesional.Location = New System.Drawing.Point(8, 24)
        Me.WinLabelTipoProfesional.Multiline = True
        Me.WinLabelTipoProfesional.Name = "WinLabelTipoProfesional"
        Me.WinLabelTipoProfesional.ReadOnly = True
        Me.WinLabelTipoProfesional.ResourceKeyForTooltip = Nothing
        Me.WinLabelTipoProfesional.Size = New System.Drawing.Size(104, 17)
        Me.WinLabelTipoProfesional.TabIndex = 0
        Me.WinLabelTipoProfesional.TabStop = False
        Me.WinLabelTipoProfesional.Text = "Tipo Profesional"
        '
        'WinGroupCaracteristicasEncargante
        '
        Me.WinGroupCaracteristicasEncargante.AllowChangeColor = False
        Me.WinGroupCaracteristicasEncargante.Controls.Add(Me.WinTextBoxNumCol)
        Me.WinGroupCaracteristicasEncargante.Controls.Add(Me.WinComboTipoProfesional)
        Me.WinGroupCaracteristicasEncargante.Controls.Add(Me.WinLabelNumCol)
        Me.WinGroupCaracteristicasEncargante.Controls.Add(Me.WinCheckBoxPorcentajeEquitativo)
        Me.WinGroupCaracteristicasEncargante.Controls.Add(Me.WinTextBoxPorcentaje)
        Me.WinGroupCaracteristicasEncargante.Controls.Add(Me.WinLabelPorcentaje)
        Me.WinGroupCaracteristicasEncargante.Controls.Add(Me.WinLabelTipoProfesional)
        Me.WinGroupCaracteristicasEncargante.enabled = True
        Me.WinGroupCaracteristicasEncargante.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinGroupCaracteristicasEncargante.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinGroupCaracteristicasEncargante.Location = New System.Drawing.Point(8, 248)
        Me.WinGroupCaracteristicasEncargante.Name = "WinGroupCaracteristicasEncargante"
        Me.WinGroupCaracteristicasEncargante.Size = New System.Drawing.Size(768, 78)
        Me.WinGroupCaracteristicasEncargante.TabIndex = 4
        Me.WinGroupCaracteristicasEncargante.TabStop = False
        Me.WinGroupCaracteristicasEncargante.text = "WinGroupBox1"
        Me.WinGroupCaracteristicasEncargante.text = "WinGroupBox1"
        Me.WinGroupCaracteristicasEncargante.UseLabelTitle = True
        '
        'WinTextBoxNumCol
        '
        Me.WinTextBoxNumCol.AllowChangeColor = False
        Me.WinTextBoxNumCol.CurrentEditionMode = Gui.EditionModes.Rejilla
        Me.WinTextBoxNumCol.DecimalNumber = New Decimal(New Integer() {0, 0, 0, 0})
        Me.WinTextBoxNumCol.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNumCol.Location = New System.Drawing.Point(688, 48)
        Me.WinTextBoxNumCol.Name = "WinTextBoxNumCol"
        Me.WinTextBoxNumCol.NumberOfDecimalDigits = 2
        Me.WinTextBoxNumCol.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNumCol.Size = New System.Drawing.Size(72, 24)
        Me.WinTextBoxNumCol.StoreDecimalNumber = False
        Me.WinTextBoxNumCol.TabIndex = 7
        '
        'WinComboTipoProfesional
        '
        Me.WinComboTipoProfesional.AllowChangeColor = False
        Me.WinComboTipoProfesional.AutoComplete = False
        Me.WinComboTipoProfesional.CurrentEditionMode = Gui.EditionModes.Seleccion
        Me.WinComboTipoProfesional.DisplayMember = Nothing
        Me.WinComboTipoProfesional.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboTipoProfesional.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboTipoProfesional.Location = New System.Drawing.Point(112, 24)
        Me.WinComboTipoProfesional.Name = "WinComboTipoProfesional"
        Me.WinComboTipoProfesional.ResourceKeyForTooltip = Nothing
        Me.WinComboTipoProfesional.Size = New System.Drawing.Size(181, 24)
        Me.WinComboTipoProfesional.TabIndex = 19
        Me.WinComboTipoProfesional.ValueMember = Nothing
        '
        'WinLabelNumCol
        '
        Me.WinLabelNumCol.AllowChangeColor = False
        Me.WinLabelNumCol.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelNumCol.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNumCol.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelNumCol.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelNumCol.Location = New System.Drawing.Point(605, 51)
        Me.WinLabelNumCol.Multiline = True
        Me.WinLabelNumCol.Name = "WinLabelNumCol"
        Me.WinLabelNumCol.ReadOnly = True
        Me.WinLabelNumCol.ResourceKeyForTooltip = Nothing
        Me.WinLabelNumCol.Size = New System.Drawing.Size(91, 16)
        Me.WinLabelNumCol.TabIndex = 6
        Me.WinLabelNumCol.TabStop = False
        Me.WinLabelNumCol.Text = "Nº Colegiado:"
        '
        'WinCheckBoxPorcentajeEquitativo
        '
        Me.WinCheckBoxPorcentajeEquitativo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinCheckBoxPorcentajeEquitativo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinCheckBoxPorcentajeEquitativo.ForeColor = System.Drawing.Color.FromArgb(CType(77, Byte), CType(103, Byte), CType(130, Byte))
        Me.WinCheckBoxPorcentajeEquitativo.Location = New System.Drawing.Point(190, 50)
        Me.WinCheckBoxPorcentajeEquitativo.Name = "WinCheckBoxPorcentajeEquitativo"
        Me.WinCheckBoxPorcentajeEquitativo.ResourceKeyForTooltip = Nothing
        Me.WinCheckBoxPorcentajeEquitativo.Size = New System.Drawing.Size(409, 24)
        Me.WinCheckBoxPorcentajeEquitativo.TabIndex = 5
        Me.WinCheckBoxPorcentajeEquitativo.Text = "Porcentaje Equitativo"
        '
        'WinGroupDireccionTelefonoMail
        '
        Me.WinGroupDireccionTelefonoMail.AllowChangeColor = False
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinLabelPiso)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinLabelNumero)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinLabelPais)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinLabelRegion)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinLabelTipoDomicilio)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinLabelCodPostal)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinLabelMunicipio)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinLabelProvincia)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinLabelCalle)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinTextBoxCodPostal)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinTextBoxPiso)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinTextBoxNumero)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinTextBoxCalle)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinComboProvincia)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinComboTipoDomicilio)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinComboRegion)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinComboPais)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinComboMunicipio)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinLabelMail)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinComboTipoMail)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinTextBoxMail)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinComboTipoTelefono)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinTextBoxTelefono)
        Me.WinGroupDireccionTelefonoMail.Controls.Add(Me.WinLabelTelefono)
        Me.WinGroupDireccionTelefonoMail.enabled = True
        Me.WinGroupDireccionTelefonoMail.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinGroupDireccionTelefonoMail.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinGroupDireccionTelefonoMail.Location = New System.Drawing.Point(8, 328)
        Me.WinGroupDireccionTelefonoMail.Name = "WinGroupDireccionTelefonoMail"
        Me.WinGroupDireccionTelefonoMail.Size = New System.Drawing.Size(768, 152)
        Me.WinGroupDireccionTelefonoMail.TabIndex = 5
        Me.WinGroupDireccionTelefonoMail.TabStop = False
        Me.WinGroupDireccionTelefonoMail.text = "WinGroupBox2"
        Me.WinGroupDireccionTelefonoMail.text = "WinGroupBox2"
        Me.WinGroupDireccionTelefonoMail.UseLabelTitle = True
        '
        'WinLabelPiso
        '
        Me.WinLabelPiso.AllowChangeColor = False
        Me.WinLabelPiso.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelPiso.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelPiso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelPiso.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelPiso.Location = New System.Drawing.Point(392, 24)
        Me.WinLabelPiso.Multiline = True
        Me.WinLabelPiso.Name = "WinLabelPiso"
        Me.WinLabelPiso.ReadOnly = True
        Me.WinLabelPiso.ResourceKeyForTooltip = Nothing
        Me.WinLabelPiso.Size = New System.Drawing.Size(40, 20)
        Me.WinLabelPiso.TabIndex = 3
        Me.WinLabelPiso.TabStop = False
        Me.WinLabelPiso.Text = "PISO"
        '
        'WinLabelNumero
        '
        Me.WinLabelNumero.AllowChangeColor = False
        Me.WinLabelNumero.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelNumero.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNumero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelNumero.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelNumero.Location = New System.Drawing.Point(360, 24)
        Me.WinLabelNumero.Multiline = True
        Me.WinLabelNumero.Name = "WinLabelNumero"
        Me.WinLabelNumero.ReadOnly = True
        Me.WinLabelNumero.ResourceKeyForTooltip = Nothing
        Me.WinLabelNumero.Size = New System.Drawing.Size(32, 20)
        Me.WinLabelNumero.TabIndex = 2
        Me.WinLabelNumero.TabStop = False
        Me.WinLabelNumero.Text = "NUM"
        '
        'WinLabelPais
        '
        Me.WinLabelPais.AllowChangeColor = False
        Me.WinLabelPais.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelPais.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelPais.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelPais.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelPais.Location = New System.Drawing.Point(520, 96)
        Me.WinLabelPais.Multiline = True
        Me.WinLabelPais.Name = "WinLabelPais"
        Me.WinLabelPais.ReadOnly = True
        Me.WinLabelPais.ResourceKeyForTooltip = Nothing
        Me.WinLabelPais.Size = New System.Drawing.Size(64, 20)
        Me.WinLabelPais.TabIndex = 19
        Me.WinLabelPais.TabStop = False
        Me.WinLabelPais.Text = "PAIS"
        '
        'WinLabelRegion
        '
        Me.WinLabelRegion.AllowChangeColor = False
        Me.WinLabelRegion.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelRegion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelRegion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelRegion.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelRegion.Location = New System.Drawing.Point(520, 72)
        Me.WinLabelRegion.Multiline = True
        Me.WinLabelRegion.Name = "WinLabelRegion"
        Me.WinLabelRegion.ReadOnly = True
        Me.WinLabelRegion.ResourceKeyForTooltip = Nothing
        Me.WinLabelRegion.Size = New System.Drawing.Size(72, 20)
        Me.WinLabelRegion.TabIndex = 14
        Me.WinLabelRegion.TabStop = False
        Me.WinLabelRegion.Text = "REGION"
        '
        'WinLabelTipoDomicilio
        '
        Me.WinLabelTipoDomicilio.AllowChangeColor = False
        Me.WinLabelTipoDomicilio.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelTipoDomicilio.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTipoDomicilio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelTipoDomicilio.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelTipoDomicilio.Location = New System.Drawing.Point(8, 72)
        Me.WinLabelTipoDomicilio.Multiline = True
        Me.WinLabelTipoDomicilio.Name = "WinLabelTipoDomicilio"
        Me.WinLabelTipoDomicilio.ReadOnly = True
        Me.WinLabelTipoDomicilio.ResourceKeyForTooltip = Nothing
        Me.WinLabelTipoDomicilio.Size = New System.Drawing.Size(96, 20)
        Me.WinLabelTipoDomicilio.TabIndex = 12
        Me.WinLabelTipoDomicilio.TabStop = False
        Me.WinLabelTipoDomicilio.Text = "TIPODOMICILIO"
        '
        'WinLabelCodPostal
        '
        Me.WinLabelCodPostal.AllowChangeColor = False
        Me.WinLabelCodPostal.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelCodPostal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelCodPostal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelCodPostal.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelCodPostal.Location = New System.Drawing.Point(8, 48)
        Me.WinLabelCodPostal.Multiline = True
        Me.WinLabelCodPostal.Name = "WinLabelCodPostal"
        Me.WinLabelCodPostal.ReadOnly = True
        Me.WinLabelCodPostal.ResourceKeyForTooltip = Nothing
        Me.WinLabelCodPostal.Size = New System.Drawing.Size(80, 20)
        Me.WinLabelCodPostal.TabIndex = 8
        Me.WinLabelCodPostal.TabStop = False
        Me.WinLabelCodPostal.Text = "CODPOSTAL"
        '
        'WinLabelMunicipio
        '
        Me.WinLabelMunicipio.AllowChangeColor = False
        Me.WinLabelMunicipio.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelMunicipio.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelMunicipio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelMunicipio.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelMunicipio.Location = New System.Drawing.Point(520, 48)
        Me.WinLabelMunicipio.Multiline = True
        Me.WinLabelMunicipio.Name = "WinLabelMunicipio"
        Me.WinLabelMunicipio.ReadOnly = True
        Me.WinLabelMunicipio.ResourceKeyForTooltip = Nothing
        Me.WinLabelMunicipio.Size = New System.Drawing.Size(72, 20)
        Me.WinLabelMunicipio.TabIndex = 10
        Me.WinLabelMunicipio.TabStop = False
        Me.WinLabelMunicipio.Text = "MUNICIPIO"
        '
        'WinLabelProvincia
        '
        Me.WinLabelProvincia.AllowChangeColor = False
        Me.WinLabelProvincia.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelProvincia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelProvincia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelProvincia.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelProvincia.Location = New System.Drawing.Point(520, 24)
        Me.WinLabelProvincia.Multiline = True
        Me.WinLabelProvincia.Name = "WinLabelProvincia"
        Me.WinLabelProvincia.ReadOnly = True
        Me.WinLabelProvincia.ResourceKeyForTooltip = Nothing
        Me.WinLabelProvincia.Size = New System.Drawing.Size(80, 20)
        Me.WinLabelProvincia.TabIndex = 6
        Me.WinLabelProvincia.TabStop = False
        Me.WinLabelProvincia.Text = "PROVINCIA"
        '
        'WinLabelCalle
        '
        Me.WinLabelCalle.AllowChangeColor = False
        Me.WinLabelCalle.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelCalle.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelCalle.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelCalle.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelCalle.Location = New System.Drawing.Point(8, 24)
        Me.WinLabelCalle.Multiline = True
        Me.WinLabelCalle.Name = "WinLabelCalle"
        Me.WinLabelCalle.ReadOnly = True
        Me.WinLabelCalle.ResourceKeyForTooltip = Nothing
        Me.WinLabelCalle.Size = New System.Drawing.Size(64, 20)
        Me.WinLabelCalle.TabIndex = 0
        Me.WinLabelCalle.TabStop = False
        Me.WinLabelCalle.Text = "CALLE"
        '
        'WinTextBoxCodPostal
        '
        Me.WinTextBoxCodPostal.AllowChangeColor = False
        Me.WinTextBoxCodPostal.CurrentEditionMode = Gui.EditionModes.Rejilla
        Me.WinTextBoxCodPostal.DecimalNumber = New Decimal(New Integer() {0, 0, 0, 0})
        Me.WinTextBoxCodPostal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxCodPostal.Location = New System.Drawing.Point(136, 48)
        Me.WinTextBoxCodPostal.Name = "WinTextBoxCodPostal"
        Me.WinTextBoxCodPostal.NumberOfDecimalDigits = 2
        Me.WinTextBoxCodPostal.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxCodPostal.Size = New System.Drawing.Size(216, 24)
        Me.WinTextBoxCodPostal.StoreDecimalNumber = False
        Me.WinTextBoxCodPostal.TabIndex = 9
        '
        'WinTextBoxPiso
        '
        Me.WinTextBoxPiso.AllowChangeColor = False
        Me.WinTextBoxPiso.CurrentEditionMode = Gui.EditionModes.Rejilla
        Me.WinTextBoxPiso.DecimalNumber = New Decimal(New Integer() {0, 0, 0, 0})
        Me.WinTextBoxPiso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxPiso.Location = New System.Drawing.Point(472, 24)
        Me.WinTextBoxPiso.Name = "WinTextBoxPiso"
        Me.WinTextBoxPiso.NumberOfDecimalDigits = 2
        Me.WinTextBoxPiso.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxPiso.Size = New System.Drawing.Size(40, 24)
        Me.WinTextBoxPiso.StoreDecimalNumber = False
        Me.WinTextBoxPiso.TabIndex = 5
        '
        'WinTextBoxNumero
        '
        Me.WinTextBoxNumero.AllowChangeColor = False
        Me.WinTextBoxNumero.CurrentEditionMode = Gui.EditionModes.Rejilla
        Me.WinTextBoxNumero.DecimalNumber = New Decimal(New Integer() {0, 0, 0, 0})
        Me.WinTextBoxNumero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNumero.Location = New System.Drawing.Point(432, 24)
        Me.WinTextBoxNumero.Name = "WinTextBoxNumero"
        Me.WinTextBoxNumero.NumberOfDecimalDigits = 2
        Me.WinTextBoxNumero.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNumero.Size = New System.Drawing.Size(32, 24)
        Me.WinTextBoxNumero.StoreDecimalNumber = False
        Me.WinTextBoxNumero.TabIndex = 4
        '
        'WinTextBoxCalle
        '
        Me.WinTextBoxCalle.AllowChangeColor = False
        Me.WinTextBoxCalle.CurrentEditionMode = Gui.EditionModes.Rejilla
        Me.WinTextBoxCalle.DecimalNumber = New Decimal(New Integer() {0, 0, 0, 0})
        Me.WinTextBoxCalle.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxCalle.Location = New System.Drawing.Point(136, 24)
        Me.WinTextBoxCalle.Name = "WinTextBoxCalle"
        Me.WinTextBoxCalle.NumberOfDecimalDigits = 2
        Me.WinTextBoxCalle.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxCalle.Size = New System.Drawing.Size(216, 24)
        Me.WinTextBoxCalle.StoreDecimalNumber = False
        Me.WinTextBoxCalle.TabIndex = 1
        '
        'WinComboProvincia
        '
        Me.WinComboProvincia.AllowChangeColor = False
        Me.WinComboProvincia.AutoComplete = True
        Me.WinComboProvincia.CurrentEditionMode = Gui.EditionModes.Rejilla
        Me.WinComboProvincia.DisplayMember = Nothing
        Me.WinComboProvincia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboProvincia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboProvincia.Location = New System.Drawing.Point(600, 24)
        Me.WinComboProvincia.Name = "WinComboProvincia"
        Me.WinComboProvincia.ResourceKeyForTooltip = Nothing
        Me.WinComboProvincia.Size = New System.Drawing.Size(160, 24)
        Me.WinComboProvincia.TabIndex = 7
        Me.WinComboProvincia.ValueMember = Nothing
        '
        'WinComboTipoDomicilio
        '
        Me.WinComboTipoDomicilio.AllowChangeColor = False
        Me.WinComboTipoDomicilio.AutoComplete = False
        Me.WinComboTipoDomicilio.CurrentEditionMode = Gui.EditionModes.Rejilla
        Me.WinComboTipoDomicilio.DisplayMember = Nothing
        Me.WinComboTipoDomicilio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboTipoDomicilio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboTipoDomicilio.Location = New System.Drawing.Point(136, 72)
        Me.WinComboTipoDomicilio.Name = "WinComboTipoDomicilio"
        Me.WinComboTipoDomicilio.ResourceKeyForTooltip = Nothing
        Me.WinComboTipoDomicilio.Size = New System.Drawing.Size(216, 24)
        Me.WinComboTipoDomicilio.TabIndex = 13
        Me.WinComboTipoDomicilio.ValueMember = Nothing
        '
        'WinComboRegion
        '
        Me.WinComboRegion.AllowChangeColor = False
        Me.WinComboRegion.AutoComplete = False
        Me.WinComboRegion.CurrentEditionMode = Gui.EditionModes.Rejilla
        Me.WinComboRegion.DisplayMember = Nothing
        Me.WinComboRegion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboRegion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboRegion.Location = New System.Drawing.Point(600, 72)
        Me.WinComboRegion.Name = "WinComboRegion"
        Me.WinComboRegion.ResourceKeyForTooltip = Nothing
        Me.WinComboRegion.Size = New System.Drawing.Size(160, 24)
        Me.WinComboRegion.TabIndex = 15
        Me.WinComboRegion.ValueMember = Nothing
        '
        'WinComboPais
        '
        Me.WinComboPais.AllowChangeColor = False
        Me.WinComboPais.AutoComplete = False
        Me.WinComboPais.CurrentEditionMode = Gui.EditionModes.Rejilla
        Me.WinComboPais.DisplayMember = Nothing
        Me.WinComboPais.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboPais.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboPais.Location = New System.Drawing.Point(600, 96)
        Me.WinComboPais.Name = "WinComboPais"
        Me.WinComboPais.ResourceKeyForTooltip = Nothing
        Me.WinComboPais.Size = New System.Drawing.Size(160, 24)
        Me.WinComboPais.TabIndex = 20
        Me.WinComboPais.ValueMember = Nothing
        '
        'WinComboMunicipio
        '
        Me.WinComboMunicipio.AllowChangeColor = False
        Me.WinComboMunicipio.AutoComplete = True
        Me.WinComboMunicipio.CurrentEditionMode = Gui.EditionModes.Rejilla
        Me.WinComboMunicipio.DisplayMember = Nothing
        Me.WinComboMunicipio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboMunicipio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboMunicipio.Location = New System.Drawing.Point(600, 48)
        Me.WinComboMunicipio.Name = "WinComboMunicipio"
        Me.WinComboMunicipio.ResourceKeyForTooltip = Nothing
        Me.WinComboMunicipio.Size = New System.Drawing.Size(160, 24)
        Me.WinComboMunicipio.TabIndex = 11
        Me.WinComboMunicipio.ValueMember = Nothing
        '
        'WinLabelMail
        '
        Me.WinLabelMail.AllowChangeColor = False
        Me.WinLabelMail.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelMail.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelMail.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelMail.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelMail.Location = New System.Drawing.Point(8, 120)
        Me.WinLabelMail.Multiline = True
        Me.WinLabelMail.Name = "WinLabelMail"
        Me.WinLabelMail.ReadOnly = True
        Me.WinLabelMail.ResourceKeyForTooltip = Nothing
        Me.WinLabelMail.Size = New System.Drawing.Size(120, 20)
        Me.WinLabelMail.TabIndex = 21
        Me.WinLabelMail.TabStop = False
        Me.WinLabelMail.Text = "MAIL"
        '
        'WinComboTipoMail
        '
        Me.WinComboTipoMail.AllowChangeColor = False
        Me.WinComboTipoMail.AutoComplete = False
        Me.WinComboTipoMail.CurrentEditionMode = Gui.EditionModes.Seleccion
        Me.WinComboTipoMail.DisplayMember = Nothing
        Me.WinComboTipoMail.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboTipoMail.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboTipoMail.Location = New System.Drawing.Point(360, 120)
        Me.WinComboTipoMail.Name = "WinComboTipoMail"
        Me.WinComboTipoMail.ResourceKeyForTooltip = Nothing
        Me.WinComboTipoMail.Size = New System.Drawing.Size(152, 24)
        Me.WinComboTipoMail.TabIndex = 23
        Me.WinComboTipoMail.ValueMember = Nothing
        Me.WinComboTipoMail.Visible = False
        '
        'WinTextBoxMail
        '
        Me.WinTextBoxMail.AllowChangeColor = False
        Me.WinTextBoxMail.CurrentEditionMode = Gui.EditionModes.Seleccion
        Me.WinTextBoxMail.DecimalNumber = New Decimal(New Integer() {0, 0, 0, 0})
        Me.WinTextBoxMail.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxMail.Location = New System.Drawing.Point(136, 120)
        Me.WinTextBoxMail.Name = "WinTextBoxMail"
        Me.WinTextBoxMail.NumberOfDecimalDigits = 2
        Me.WinTextBoxMail.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxMail.Size = New System.Drawing.Size(216, 24)
        Me.WinTextBoxMail.StoreDecimalNumber = False
        Me.WinTextBoxMail.TabIndex = 22
        '
        'WinComboTipoTelefono
        '
        Me.WinComboTipoTelefono.AllowChangeColor = False
        Me.WinComboTipoTelefono.AutoComplete = False
        Me.WinComboTipoTelefono.CurrentEditionMode = Gui.EditionModes.Rejilla
        Me.WinComboTipoTelefono.DisplayMember = Nothing
        Me.WinComboTipoTelefono.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboTipoTelefono.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboTipoTelefono.Location = New System.Drawing.Point(360, 96)
        Me.WinComboTipoTelefono.Name = "WinComboTipoTelefono"
        Me.WinComboTipoTelefono.ResourceKeyForTooltip = Nothing
        Me.WinComboTipoTelefono.Size = New System.Drawing.Size(152, 24)
        Me.WinComboTipoTelefono.TabIndex = 18
        Me.WinComboTipoTelefono.ValueMember = Nothing
        '
        'WinTextBoxTelefono
        '
        Me.WinTextBoxTelefono.AllowChangeColor = False
        Me.WinTextBoxTelefono.CurrentEditionMode = Gui.EditionModes.Rejilla
        Me.WinTextBoxTelefono.DecimalNumber = New Decimal(New Integer() {0, 0, 0, 0})
        Me.WinTextBoxTelefono.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxTelefono.Location = New System.Drawing.Point(136, 96)
        Me.WinTextBoxTelefono.Name = "WinTextBoxTelefono"
        Me.WinTextBoxTelefono.NumberOfDecimalDigits = 2
        Me.WinTextBoxTelefono.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxTelefono.Size = New System.Drawing.Size(216, 24)
        Me.WinTextBoxTelefono.StoreDecimalNumber = False
        Me.WinTextBoxTelefono.TabIndex = 17
        '
        'WinLabelTelefono
        '
        Me.WinLabelTelefono.AllowChangeColor = False
        Me.WinLabelTelefono.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelTelefono.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTelefono.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelTelefono.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelTelefono.Location = New System.Drawing.Point(8, 96)
        Me.WinLabelTelefono.Multiline = True
        Me.WinLabelTelefono.Name = "WinLabelTelefono"
        Me.WinLabelTelefono.ReadOnly = True
        Me.WinLabelTelefono.ResourceKeyForTooltip = Nothing
        Me.WinLabelTelefono.Size = New System.Drawing.Size(88, 20)
        Me.WinLabelTelefono.TabIndex = 16
        Me.WinLabelTelefono.TabStop = False
        Me.WinLabelTelefono.Text = "TELEFONO"
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonAceptar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(600, 488)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(170, 40)
        Me.WinRoundPanel1.TabIndex = 26
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(88, 8)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(75, 24)
        Me.WinButtonCancelar.TabIndex = 28
        Me.WinButtonCancelar.Text = "CANCELAR"
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(8, 8)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(75, 24)
        Me.WinButtonAceptar.TabIndex = 27
        Me.WinButtonAceptar.Text = "ACEPTAR"
        '
        'ucDatosOrganismo
        '
        Me.ucDatosOrganismo.AllowChangeColor = False
        Me.ucDatosOrganismo.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.ucDatosOrganismo.Location = New System.Drawing.Point(8, 84)
        Me.ucDatosOrganismo.Name = "ucDatosOrganismo"
        Me.ucDatosOrganismo.Size = New System.Drawing.Size(768, 160)
        Me.ucDatosOrganismo.TabIndex = 3
        '
        'WinRadioPersona
        '
        Me.WinRadioPersona.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinRadioPersona.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRadioPersona.Location = New System.Drawing.Point(192, 66)
        Me.WinRadioPersona.Name = "WinRadioPersona"
        Me.WinRadioPersona.ResourceKeyForTooltip = Nothing
        Me.WinRadioPersona.Size = New System.Drawing.Size(176, 24)
        Me.WinRadioPersona.TabIndex = 1
        Me.WinRadioPersona.Text = "WinRadioButton1"
        '
        'WinRadioOrganismo
        '
        Me.WinRadioOrganismo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinRadioOrganismo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRadioOrganismo.Location = New System.Drawing.Point(456, 66)
        Me.WinRadioOrganismo.Name = "WinRadioOrganismo"
        Me.WinRadioOrganismo.ResourceKeyForTooltip = Nothing
        Me.WinRadioOrganismo.Size = New System.Drawing.Size(168, 24)
        Me.WinRadioOrganismo.TabIndex = 2
        Me.WinRadioOrganismo.Text = "WinRadioButton2"
        '
        'Formfichaprofesional
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(786, 536)
        Me.Controls.Add(Me.WinGroupCaracteristicasEncargante)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.WinRadioOrganismo)
        Me.Controls.Add(Me.WinRadioPersona)
        Me.Controls.Add(Me.WinGroupDireccionTelefonoMail)
        Me.Controls.Add(Me.PanelBusquedaSencillaProfesionales)
        Me.Controls.Add(Me.ucDatosOrganismo)
        Me.Controls.Add(Me.ucDatosPersona)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Formfichaprofesional"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Formfichaprofesional"
        Me.Controls.SetChildIndex(Me.ucDatosPersona, 0)
        Me.Controls.SetChildIndex(Me.ucDatosOrganismo, 0)
        Me.Controls.SetChildIndex(Me.PanelBusquedaSencillaProfesionales, 0)
        Me.Controls.SetChildIndex(Me.WinGroupDireccionTelefonoMail, 0)
        Me.Controls.SetChildIndex(Me.WinRadioPersona, 0)
        Me.Controls.SetChildIndex(Me.WinRadioOrganismo, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.WinGroupCaracteristicasEncargante, 0)
        Me.WinGroupCaracteristicasEncargante.ResumeLayout(False)
        Me.WinGroupCaracteristicasEncargante.PerformLayout()
        Me.WinGroupDireccionTelefonoMail.ResumeLayout(False)
        Me.WinGroupDireccionTelefonoMail.PerformLayout()
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
