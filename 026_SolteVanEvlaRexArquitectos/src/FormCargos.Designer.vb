Partial Class FormCargos
    Inherits Gui.Forms.WinForm

    'Descartar invalidaciones de formulario realizadas para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Panel1 As Gui.Forms.WinPanel
    Friend WithEvents radioShowCurrent As Gui.Forms.WinRadioButton
    Friend WithEvents radioShowDeleted As Gui.Forms.WinRadioButton
    Friend WithEvents btExpand As Gui.Forms.WinImageButton
    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents btCancel As Gui.Forms.WinButton
    Friend WithEvents WBAlmacenar As Gui.Forms.WinButton
    Friend WithEvents btRestore As Gui.Forms.WinButton
    Friend WithEvents btDelete As Gui.Forms.WinButton
    Friend WithEvents WBDeshacerCambios As Gui.Forms.WinButton
    Friend WithEvents btCollapse As Gui.Forms.WinImageButton
    Friend WithEvents groupInfEspecifica As Gui.Forms.WinGroupBox
    Friend WithEvents WLMunicipio As Gui.Forms.WinLabel
    Friend WithEvents WTCentro As Gui.Forms.WinTextBox
    Friend WithEvents WLTipoOrgano As Gui.Forms.WinLabel
    Friend WithEvents WCBTiposAdministracion As Gui.Forms.WinComboBox
    Friend WithEvents WLTipoCargoTortafen As Gui.Forms.WinLabel
    Friend WithEvents WCBTipoCargoTortafen As Gui.Forms.WinComboBox
    Friend WithEvents WLProvincia As Gui.Forms.WinLabel
    Friend WithEvents WCBTiposContrato As Gui.Forms.WinComboBox
    Friend WithEvents WCBProvincia As Gui.Forms.WinComboBox
    Friend WithEvents WLTipoAdministracion As Gui.Forms.WinLabel
    Friend WithEvents WCBMunicipio As Gui.Forms.WinComboBox
    Friend WithEvents WCBTipoOrgano As Gui.Forms.WinComboBox
    Friend WithEvents WLDocencia As Gui.Forms.WinLabel
    Friend WithEvents WCBTipoDedicacion As Gui.Forms.WinComboBox
    Friend WithEvents WCBTiposDocencia As Gui.Forms.WinComboBox
    Friend WithEvents WLTipoContrato As Gui.Forms.WinLabel
    Friend WithEvents WLCentro As Gui.Forms.WinLabel
    Friend WithEvents WLTipoDedicacion As Gui.Forms.WinLabel
    Friend WithEvents WinDataGridCargos As Gui.Forms.WinDataGrid
    Friend WithEvents WinDataGridCargosEliminados As Gui.Forms.WinDataGrid

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridStyleInfo5 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridStyleInfo6 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.Panel1 = New Gui.Forms.WinPanel
        Me.radioShowCurrent = New Gui.Forms.WinRadioButton
        Me.radioShowDeleted = New Gui.Forms.WinRadioButton
        Me.WinRoundPanel1 = New PanelRedondo
        Me.btCancel = New Gui.Forms.WinButton
        Me.WBAlmacenar = New Gui.Forms.WinButton
        Me.WBDeshacerCambios = New Gui.Forms.WinButton
        Me.btCollapse = New Gui.Forms.WinImageButton
        Me.btRestore = New Gui.Forms.WinButton
        Me.btDelete = New Gui.Forms.WinButton
        Me.btExpand = New Gui.Forms.WinImageButton
        Me.groupInfEspecifica = New Gui.Forms.WinGroupBox
        Me.WLMunicipio = New Gui.Forms.WinLabel
        Me.WTCentro = New Gui.Forms.WinTextBox
        Me.WLTipoOrgano = New Gui.Forms.WinLabel
        Me.WCBTiposAdministracion = New Gui.Forms.WinComboBox
        Me.WLTipoCargoTortafen = New Gui.Forms.WinLabel
        Me.WCBTipoCargoTortafen = New Gui.Forms.WinComboBox
        Me.WLProvincia = New Gui.Forms.WinLabel
        Me.WCBTiposContrato = New Gui.Forms.WinComboBox
        Me.WCBProvincia = New Gui.Forms.WinComboBox
        Me.WCBMunicipio = New Gui.Forms.WinComboBox
        Me.WCBTipoOrgano = New Gui.Forms.WinComboBox
        Me.WCBTipoDedicacion = New Gui.Forms.WinComboBox
        Me.WCBTiposDocencia = New Gui.Forms.WinComboBox
        Me.WLTipoContrato = New Gui.Forms.WinLabel
        Me.WLCentro = New Gui.Forms.WinLabel
        Me.WLTipoDedicacion = New Gui.Forms.WinLabel
        Me.WLDocencia = New Gui.Forms.WinLabel
        Me.WLTipoAdministracion = New Gui.Forms.WinLabel
        Me.WinDataGridCargos = New Gui.Forms.WinDataGrid
        Me.WinDataGridCargosEliminados = New Gui.Forms.WinDataGrid
        Me.Panel1.SuspendLayout()
        Me.WinRoundPanel1.SuspendLayout()
        Me.groupInfEspecifica.SuspendLayout()
        CType(Me.WinDataGridCargos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinDataGridCargosEliminados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.AllowChangeColor = False
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Panel1.Controls.Add(Me.radioShowCurrent)
        Me.Panel1.Controls.Add(Me.radioShowDeleted)
        Me.Panel1.Controls.Add(Me.WinRoundPanel1)
        Me.Panel1.Controls.Add(Me.btCollapse)
        Me.Panel1.Controls.Add(Me.btRestore)
        Me.Panel1.Controls.Add(Me.btDelete)
        Me.Panel1.Controls.Add(Me.btExpand)
        Me.Panel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Panel1.Location = New System.Drawing.Point(8, 336)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(768, 72)
        Me.Panel1.TabIndex = 22
        '
        'radioShowCurrent
        '
        Me.radioShowCurrent.Checked = True
        Me.radioShowCurrent.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioShowCurrent.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioShowCurrent.Location = New System.Drawing.Point(8, 16)
        Me.radioShowCurrent.Name = "radioShowCurrent"
        Me.radioShowCurrent.ResourceKeyForTooltip = Nothing
        Me.radioShowCurrent.Size = New System.Drawing.Size(176, 24)
        Me.radioShowCurrent.TabIndex = 15
        Me.radioShowCurrent.TabStop = True
        Me.radioShowCurrent.Text = "Muestra Filas Vigentes"
        '
        'radioShowDeleted
        '
        Me.radioShowDeleted.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioShowDeleted.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioShowDeleted.Location = New System.Drawing.Point(184, 16)
        Me.radioShowDeleted.Name = "radioShowDeleted"
        Me.radioShowDeleted.ResourceKeyForTooltip = Nothing
        Me.radioShowDeleted.Size = New System.Drawing.Size(176, 24)
        Me.radioShowDeleted.TabIndex = 14
        Me.radioShowDeleted.Text = "Muestra Filas Borradas"
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.btCancel)
        Me.WinRoundPanel1.Controls.Add(Me.WBAlmacenar)
        Me.WinRoundPanel1.Controls.Add(Me.WBDeshacerCambios)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(568, 8)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(184, 36)
        Me.WinRoundPanel1.TabIndex = 13
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btCancel.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btCancel.Location = New System.Drawing.Point(96, 8)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.ResourceKeyForBgImage = Nothing
        Me.btCancel.ResourceKeyForTooltip = Nothing
        Me.btCancel.Size = New System.Drawing.Size(80, 22)
        Me.btCancel.TabIndex = 13
        Me.btCancel.Text = "Cancelar"
        '
        'WBAlmacenar
        '
        Me.WBAlmacenar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WBAlmacenar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WBAlmacenar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WBAlmacenar.Location = New System.Drawing.Point(8, 8)
        Me.WBAlmacenar.Name = "WBAlmacenar"
        Me.WBAlmacenar.ResourceKeyForBgImage = Nothing
        Me.WBAlmacenar.ResourceKeyForTooltip = Nothing
        Me.WBAlmacenar.Size = New System.Drawing.Size(80, 22)
        Me.WBAlmacenar.TabIndex = 6
        Me.WBAlmacenar.Text = "Salvar"
        '
        'WBDeshacerCambios
        '
        Me.WBDeshacerCambios.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WBDeshacerCambios.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WBDeshacerCambios.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WBDeshacerCambios.Location = New System.Drawing.Point(-24, 8)
        Me.WBDeshacerCambios.Name = "WBDeshacerCambios"
        Me.WBDeshacerCambios.ResourceKeyForBgImage = Nothing
        Me.WBDeshacerCambios.ResourceKeyForTooltip = Nothing
        Me.WBDeshacerCambios.Size = New System.Drawing.Size(32, 21)
        Me.WBDeshacerCambios.TabIndex = 2
        Me.WBDeshacerCambios.Text = "Deshacer Cambios"
        Me.WBDeshacerCambios.Visible = False
        '
        'btCollapse
        '
        Me.btCollapse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCollapse.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.btCollapse.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btCollapse.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btCollapse.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btCollapse.Location = New System.Drawing.Point(664, 8)
        Me.btCollapse.Name = "btCollapse"
        Me.btCollapse.ResourceKeyForImage = Nothing
        Me.btCollapse.ResourceKeyForImageDown = Nothing
        Me.btCollapse.ResourceKeyForImageOver = Nothing
        Me.btCollapse.ResourceKeyForText = Nothing
        Me.btCollapse.ResourceKeyForTooltip = Nothing
        Me.btCollapse.Size = New System.Drawing.Size(64, 21)
        Me.btCollapse.TabIndex = 0
        Me.btCollapse.TabStop = False
        Me.btCollapse.Text = "Collapse"
        Me.btCollapse.Visible = False
        '
        'btRestore
        '
        Me.btRestore.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btRestore.BackColor = System.Drawing.Color.Aqua
        Me.btRestore.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btRestore.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btRestore.Location = New System.Drawing.Point(376, 18)
        Me.btRestore.Name = "btRestore"
        Me.btRestore.ResourceKeyForBgImage = Nothing
        Me.btRestore.ResourceKeyForTooltip = Nothing
        Me.btRestore.Size = New System.Drawing.Size(112, 22)
        Me.btRestore.TabIndex = 12
        Me.btRestore.Text = "Restaurar Fila"
        Me.btRestore.Visible = False
        '
        'btDelete
        '
        Me.btDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btDelete.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btDelete.Location = New System.Drawing.Point(376, 16)
        Me.btDelete.Name = "btDelete"
        Me.btDelete.ResourceKeyForBgImage = Nothing
        Me.btDelete.ResourceKeyForTooltip = Nothing
        Me.btDelete.Size = New System.Drawing.Size(112, 22)
        Me.btDelete.TabIndex = 11
        Me.btDelete.Text = "Delete Row"
        Me.btDelete.Visible = False
        '
        'btExpand
        '
        Me.btExpand.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btExpand.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btExpand.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btExpand.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.btExpand.Location = New System.Drawing.Point(664, 8)
        Me.btExpand.Name = "btExpand"
        Me.btExpand.ResourceKeyForImage = Nothing
        Me.btExpand.ResourceKeyForImageDown = Nothing
        Me.btExpand.ResourceKeyForImageOver = Nothing
        Me.btExpand.ResourceKeyForText = Nothing
        Me.btExpand.ResourceKeyForTooltip = Nothing
        Me.btExpand.Size = New System.Drawing.Size(64, 24)
        Me.btExpand.TabIndex = 0
        Me.btExpand.TabStop = False
        '
        'groupInfEspecifica
        '
        Me.groupInfEspecifica.AllowChangeColor = False
        Me.groupInfEspecifica.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.groupInfEspecifica.Controls.Add(Me.WTCentro)
        Me.groupInfEspecifica.Controls.Add(Me.WCBTiposAdministracion)
        Me.groupInfEspecifica.Controls.Add(Me.WCBTipoCargoTortafen)
        Me.groupInfEspecifica.Controls.Add(Me.WCBTiposContrato)
        Me.groupInfEspecifica.Controls.Add(Me.WCBProvincia)
        Me.groupInfEspecifica.Controls.Add(Me.WCBMunicipio)
        Me.groupInfEspecifica.Controls.Add(Me.WCBTipoOrgano)
        Me.groupInfEspecifica.Controls.Add(Me.WCBTipoDedicacion)
        Me.groupInfEspecifica.Controls.Add(Me.WCBTiposDocencia)
        Me.groupInfEspecifica.Controls.Add(Me.WLTipoCargoTortafen)
        Me.groupInfEspecifica.Controls.Add(Me.WLTipoContrato)
        Me.groupInfEspecifica.Controls.Add(Me.WLTipoAdministracion)
        Me.groupInfEspecifica.Controls.Add(Me.WLDocencia)
        Me.groupInfEspecifica.Controls.Add(Me.WLProvincia)
        Me.groupInfEspecifica.Controls.Add(Me.WLCentro)
        Me.groupInfEspecifica.Controls.Add(Me.WLMunicipio)
        Me.groupInfEspecifica.Controls.Add(Me.WLTipoDedicacion)
        Me.groupInfEspecifica.Controls.Add(Me.WLTipoOrgano)
        Me.groupInfEspecifica.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupInfEspecifica.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupInfEspecifica.Location = New System.Drawing.Point(8, 176)
        Me.groupInfEspecifica.Name = "groupInfEspecifica"
        Me.groupInfEspecifica.Size = New System.Drawing.Size(768, 144)
        Me.groupInfEspecifica.TabIndex = 21
        Me.groupInfEspecifica.TabStop = False
        Me.groupInfEspecifica.text = "Información específica del tipo de cargo"
        '
        'WLMunicipio
        '
        Me.WLMunicipio.AllowChangeColor = False
        Me.WLMunicipio.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WLMunicipio.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WLMunicipio.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WLMunicipio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WLMunicipio.Location = New System.Drawing.Point(16, 88)
        Me.WLMunicipio.Multiline = True
        Me.WLMunicipio.Name = "WLMunicipio"
        Me.WLMunicipio.ReadOnly = True
        Me.WLMunicipio.ResourceKeyForTooltip = Nothing
        Me.WLMunicipio.Size = New System.Drawing.Size(72, 20)
        Me.WLMunicipio.TabIndex = 31
        Me.WLMunicipio.TabStop = False
        Me.WLMunicipio.Text = "Municipio:"
        Me.WLMunicipio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.WLMunicipio.Visible = False
        '
        'WTCentro
        '
        Me.WTCentro.AllowChangeColor = False
        Me.WTCentro.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WTCentro.DecimalNumber = 0
        Me.WTCentro.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WTCentro.Location = New System.Drawing.Point(88, 88)
        Me.WTCentro.Name = "WTCentro"
        Me.WTCentro.NumberOfDecimalDigits = 2
        Me.WTCentro.ResourceKeyForTooltip = Nothing
        Me.WTCentro.Size = New System.Drawing.Size(160, 24)
        Me.WTCentro.StoreDecimalNumber = False
        Me.WTCentro.TabIndex = 20
        Me.WTCentro.Text = ""
        Me.WTCentro.Visible = False
        '
        'WLTipoOrgano
        '
        Me.WLTipoOrgano.AllowChangeColor = False
        Me.WLTipoOrgano.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WLTipoOrgano.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WLTipoOrgano.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WLTipoOrgano.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WLTipoOrgano.Location = New System.Drawing.Point(256, 40)
        Me.WLTipoOrgano.Multiline = True
        Me.WLTipoOrgano.Name = "WLTipoOrgano"
        Me.WLTipoOrgano.ReadOnly = True
        Me.WLTipoOrgano.ResourceKeyForTooltip = Nothing
        Me.WLTipoOrgano.Size = New System.Drawing.Size(72, 20)
        Me.WLTipoOrgano.TabIndex = 26
        Me.WLTipoOrgano.TabStop = False
        Me.WLTipoOrgano.Text = "Tipo Organo:"
        Me.WLTipoOrgano.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.WLTipoOrgano.Visible = False
        '
        'WCBTiposAdministracion
        '
        Me.WCBTiposAdministracion.AllowChangeColor = False
        Me.WCBTiposAdministracion.AutoComplete = False
        Me.WCBTiposAdministracion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WCBTiposAdministracion.DisplayMember = Nothing
        Me.WCBTiposAdministracion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WCBTiposAdministracion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WCBTiposAdministracion.ItemHeight = 16
        Me.WCBTiposAdministracion.Location = New System.Drawing.Point(600, 40)
        Me.WCBTiposAdministracion.Name = "WCBTiposAdministracion"
        Me.WCBTiposAdministracion.ResourceKeyForTooltip = Nothing
        Me.WCBTiposAdministracion.Size = New System.Drawing.Size(160, 24)
        Me.WCBTiposAdministracion.TabIndex = 6
        Me.WCBTiposAdministracion.ValueMember = Nothing
        Me.WCBTiposAdministracion.Visible = False
        '
        'WLTipoCargoTortafen
        '
        Me.WLTipoCargoTortafen.AllowChangeColor = False
        Me.WLTipoCargoTortafen.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WLTipoCargoTortafen.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WLTipoCargoTortafen.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WLTipoCargoTortafen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WLTipoCargoTortafen.Location = New System.Drawing.Point(16, 40)
        Me.WLTipoCargoTortafen.Multiline = True
        Me.WLTipoCargoTortafen.Name = "WLTipoCargoTortafen"
        Me.WLTipoCargoTortafen.ReadOnly = True
        Me.WLTipoCargoTortafen.ResourceKeyForTooltip = Nothing
        Me.WLTipoCargoTortafen.Size = New System.Drawing.Size(72, 16)
        Me.WLTipoCargoTortafen.TabIndex = 24
        Me.WLTipoCargoTortafen.TabStop = False
        Me.WLTipoCargoTortafen.Text = "Cargo:"
        Me.WLTipoCargoTortafen.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.WLTipoCargoTortafen.Visible = False
        '
        'WCBTipoCargoTortafen
        '
        Me.WCBTipoCargoTortafen.AllowChangeColor = False
        Me.WCBTipoCargoTortafen.AutoComplete = False
        Me.WCBTipoCargoTortafen.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WCBTipoCargoTortafen.DisplayMember = Nothing
        Me.WCBTipoCargoTortafen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WCBTipoCargoTortafen.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WCBTipoCargoTortafen.ItemHeight = 16
        Me.WCBTipoCargoTortafen.Location = New System.Drawing.Point(88, 40)
        Me.WCBTipoCargoTortafen.Name = "WCBTipoCargoTortafen"
        Me.WCBTipoCargoTortafen.ResourceKeyForTooltip = Nothing
        Me.WCBTipoCargoTortafen.Size = New System.Drawing.Size(160, 24)
        Me.WCBTipoCargoTortafen.TabIndex = 25
        Me.WCBTipoCargoTortafen.ValueMember = Nothing
        Me.WCBTipoCargoTortafen.Visible = False
        '
        'WLProvincia
        '
        Me.WLProvincia.AllowChangeColor = False
        Me.WLProvincia.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WLProvincia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WLProvincia.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WLProvincia.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WLProvincia.Location = New System.Drawing.Point(16, 88)
        Me.WLProvincia.Multiline = True
        Me.WLProvincia.Name = "WLProvincia"
        Me.WLProvincia.ReadOnly = True
        Me.WLProvincia.ResourceKeyForTooltip = Nothing
        Me.WLProvincia.Size = New System.Drawing.Size(72, 20)
        Me.WLProvincia.TabIndex = 14
        Me.WLProvincia.TabStop = False
        Me.WLProvincia.Text = "Provincia:"
        Me.WLProvincia.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.WLProvincia.Visible = False
        '
        'WCBTiposContrato
        '
        Me.WCBTiposContrato.AllowChangeColor = False
        Me.WCBTiposContrato.AutoComplete = False
        Me.WCBTiposContrato.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WCBTiposContrato.DisplayMember = Nothing
        Me.WCBTiposContrato.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WCBTiposContrato.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WCBTiposContrato.ItemHeight = 16
        Me.WCBTiposContrato.Location = New System.Drawing.Point(88, 40)
        Me.WCBTiposContrato.Name = "WCBTiposContrato"
        Me.WCBTiposContrato.ResourceKeyForTooltip = Nothing
        Me.WCBTiposContrato.Size = New System.Drawing.Size(160, 24)
        Me.WCBTiposContrato.TabIndex = 8
        Me.WCBTiposContrato.ValueMember = Nothing
        Me.WCBTiposContrato.Visible = False
        '
        'WCBProvincia
        '
        Me.WCBProvincia.AllowChangeColor = False
        Me.WCBProvincia.AutoComplete = False
        Me.WCBProvincia.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WCBProvincia.DisplayMember = Nothing
        Me.WCBProvincia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WCBProvincia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WCBProvincia.ItemHeight = 16
        Me.WCBProvincia.Location = New System.Drawing.Point(88, 88)
        Me.WCBProvincia.Name = "WCBProvincia"
        Me.WCBProvincia.ResourceKeyForTooltip = Nothing
        Me.WCBProvincia.Size = New System.Drawing.Size(160, 24)
        Me.WCBProvincia.TabIndex = 13
        Me.WCBProvincia.ValueMember = Nothing
        Me.WCBProvincia.Visible = False
        '
        'WCBMunicipio
        '
        Me.WCBMunicipio.AllowChangeColor = False
        Me.WCBMunicipio.AutoComplete = False
        Me.WCBMunicipio.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WCBMunicipio.DisplayMember = Nothing
        Me.WCBMunicipio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WCBMunicipio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WCBMunicipio.ItemHeight = 16
        Me.WCBMunicipio.Location = New System.Drawing.Point(88, 88)
        Me.WCBMunicipio.Name = "WCBMunicipio"
        Me.WCBMunicipio.ResourceKeyForTooltip = Nothing
        Me.WCBMunicipio.Size = New System.Drawing.Size(160, 24)
        Me.WCBMunicipio.TabIndex = 16
        Me.WCBMunicipio.ValueMember = Nothing
        Me.WCBMunicipio.Visible = False
        '
        'WCBTipoOrgano
        '
        Me.WCBTipoOrgano.AllowChangeColor = False
        Me.WCBTipoOrgano.AutoComplete = False
        Me.WCBTipoOrgano.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WCBTipoOrgano.DisplayMember = Nothing
        Me.WCBTipoOrgano.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WCBTipoOrgano.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WCBTipoOrgano.ItemHeight = 16
        Me.WCBTipoOrgano.Location = New System.Drawing.Point(328, 40)
        Me.WCBTipoOrgano.Name = "WCBTipoOrgano"
        Me.WCBTipoOrgano.ResourceKeyForTooltip = Nothing
        Me.WCBTipoOrgano.Size = New System.Drawing.Size(160, 24)
        Me.WCBTipoOrgano.TabIndex = 27
        Me.WCBTipoOrgano.ValueMember = Nothing
        Me.WCBTipoOrgano.Visible = False
        '
        'WCBTipoDedicacion
        '
        Me.WCBTipoDedicacion.AllowChangeColor = False
        Me.WCBTipoDedicacion.AutoComplete = False
        Me.WCBTipoDedicacion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WCBTipoDedicacion.DisplayMember = Nothing
        Me.WCBTipoDedicacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WCBTipoDedicacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WCBTipoDedicacion.ItemHeight = 16
        Me.WCBTipoDedicacion.Location = New System.Drawing.Point(328, 40)
        Me.WCBTipoDedicacion.Name = "WCBTipoDedicacion"
        Me.WCBTipoDedicacion.ResourceKeyForTooltip = Nothing
        Me.WCBTipoDedicacion.Size = New System.Drawing.Size(160, 24)
        Me.WCBTipoDedicacion.TabIndex = 11
        Me.WCBTipoDedicacion.ValueMember = Nothing
        Me.WCBTipoDedicacion.Visible = False
        '
        'WCBTiposDocencia
        '
        Me.WCBTiposDocencia.AllowChangeColor = False
        Me.WCBTiposDocencia.AutoComplete = False
        Me.WCBTiposDocencia.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WCBTiposDocencia.DisplayMember = Nothing
        Me.WCBTiposDocencia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WCBTiposDocencia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WCBTiposDocencia.ItemHeight = 16
        Me.WCBTiposDocencia.Location = New System.Drawing.Point(600, 40)
        Me.WCBTiposDocencia.Name = "WCBTiposDocencia"
        Me.WCBTiposDocencia.ResourceKeyForTooltip = Nothing
        Me.WCBTiposDocencia.Size = New System.Drawing.Size(160, 24)
        Me.WCBTiposDocencia.TabIndex = 18
        Me.WCBTiposDocencia.ValueMember = Nothing
        Me.WCBTiposDocencia.Visible = False
        '
        'WLTipoContrato
        '
        Me.WLTipoContrato.AllowChangeColor = False
        Me.WLTipoContrato.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WLTipoContrato.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WLTipoContrato.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WLTipoContrato.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WLTipoContrato.Location = New System.Drawing.Point(16, 40)
        Me.WLTipoContrato.Multiline = True
        Me.WLTipoContrato.Name = "WLTipoContrato"
        Me.WLTipoContrato.ReadOnly = True
        Me.WLTipoContrato.ResourceKeyForTooltip = Nothing
        Me.WLTipoContrato.Size = New System.Drawing.Size(72, 20)
        Me.WLTipoContrato.TabIndex = 22
        Me.WLTipoContrato.TabStop = False
        Me.WLTipoContrato.Text = "Contrato:"
        Me.WLTipoContrato.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.WLTipoContrato.Visible = False
        '
        'WLCentro
        '
        Me.WLCentro.AllowChangeColor = False
        Me.WLCentro.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WLCentro.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WLCentro.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WLCentro.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WLCentro.Location = New System.Drawing.Point(24, 88)
        Me.WLCentro.Multiline = True
        Me.WLCentro.Name = "WLCentro"
        Me.WLCentro.ReadOnly = True
        Me.WLCentro.ResourceKeyForTooltip = Nothing
        Me.WLCentro.Size = New System.Drawing.Size(64, 20)
        Me.WLCentro.TabIndex = 19
        Me.WLCentro.TabStop = False
        Me.WLCentro.Text = "Centro:"
        Me.WLCentro.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.WLCentro.Visible = False
        '
        'WLTipoDedicacion
        '
        Me.WLTipoDedicacion.AllowChangeColor = False
        Me.WLTipoDedicacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WLTipoDedicacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WLTipoDedicacion.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WLTipoDedicacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WLTipoDedicacion.Location = New System.Drawing.Point(264, 40)
        Me.WLTipoDedicacion.Multiline = True
        Me.WLTipoDedicacion.Name = "WLTipoDedicacion"
        Me.WLTipoDedicacion.ReadOnly = True
        Me.WLTipoDedicacion.ResourceKeyForTooltip = Nothing
        Me.WLTipoDedicacion.Size = New System.Drawing.Size(64, 20)
        Me.WLTipoDedicacion.TabIndex = 23
        Me.WLTipoDedicacion.TabStop = False
        Me.WLTipoDedicacion.Text = "Dedicacion:"
        Me.WLTipoDedicacion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.WLTipoDedicacion.Visible = False
        '
        'WLDocencia
        '
        Me.WLDocencia.AllowChangeColor = False
        Me.WLDocencia.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WLDocencia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WLDocencia.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WLDocencia.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WLDocencia.Location = New System.Drawing.Point(496, 40)
        Me.WLDocencia.Multiline = True
        Me.WLDocencia.Name = "WLDocencia"
        Me.WLDocencia.ReadOnly = True
        Me.WLDocencia.ResourceKeyForTooltip = Nothing
        Me.WLDocencia.Size = New System.Drawing.Size(104, 23)
        Me.WLDocencia.TabIndex = 17
        Me.WLDocencia.TabStop = False
        Me.WLDocencia.Text = "Tipo de Docencia:"
        Me.WLDocencia.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.WLDocencia.Visible = False
        '
        'WLTipoAdministracion
        '
        Me.WLTipoAdministracion.AllowChangeColor = False
        Me.WLTipoAdministracion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WLTipoAdministracion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WLTipoAdministracion.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WLTipoAdministracion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WLTipoAdministracion.Location = New System.Drawing.Point(496, 40)
        Me.WLTipoAdministracion.Multiline = True
        Me.WLTipoAdministracion.Name = "WLTipoAdministracion"
        Me.WLTipoAdministracion.ReadOnly = True
        Me.WLTipoAdministracion.ResourceKeyForTooltip = Nothing
        Me.WLTipoAdministracion.Size = New System.Drawing.Size(104, 23)
        Me.WLTipoAdministracion.TabIndex = 21
        Me.WLTipoAdministracion.TabStop = False
        Me.WLTipoAdministracion.Text = "Tipo Administración:"
        Me.WLTipoAdministracion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.WLTipoAdministracion.Visible = False
        '
        'WinDataGridCargos
        '
        Me.WinDataGridCargos.AccessibilityEnabled = True
        Me.WinDataGridCargos.ActivateCurrentCellBehavior = Syncfusion.Windows.Forms.Grid.GridCellActivateAction.ClickOnCell
        Me.WinDataGridCargos.AllowDragSelectedCols = True
        Me.WinDataGridCargos.AllowResizeToFit = False
        Me.WinDataGridCargos.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.WinDataGridCargos.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.WinDataGridCargos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.WinDataGridCargos.ControllerOptions = CType(((((Syncfusion.Windows.Forms.Grid.GridControllerOptions.ClickCells Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.DragSelectRowOrColumn) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.ResizeCells) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.SelectCells) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.ExcelLikeSelection), Syncfusion.Windows.Forms.Grid.GridControllerOptions)
        Me.WinDataGridCargos.ExtendedTextColumns = Nothing
        Me.WinDataGridCargos.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinDataGridCargos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinDataGridCargos.Location = New System.Drawing.Point(8, 16)
        Me.WinDataGridCargos.Name = "WinDataGridCargos"
        Me.WinDataGridCargos.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.WinDataGridCargos.ResourceKeyForTooltip = Nothing
        Me.WinDataGridCargos.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.WinDataGridCargos.ShowHandCursor = True
        Me.WinDataGridCargos.ShowPopUpForText = False
        Me.WinDataGridCargos.Size = New System.Drawing.Size(768, 152)
        Me.WinDataGridCargos.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.WinDataGridCargos.TabIndex = 20
        GridStyleInfo5.Font.Bold = False
        GridStyleInfo5.Font.Facename = "Tahoma"
        GridStyleInfo5.Font.Italic = False
        GridStyleInfo5.Font.Size = 8.0!
        GridStyleInfo5.Font.Strikeout = False
        GridStyleInfo5.Font.Underline = False
        Me.WinDataGridCargos.TableStyle = GridStyleInfo5
        Me.WinDataGridCargos.ThemesEnabled = True
        '
        'WinDataGridCargosEliminados
        '
        Me.WinDataGridCargosEliminados.AccessibilityEnabled = True
        Me.WinDataGridCargosEliminados.ActivateCurrentCellBehavior = Syncfusion.Windows.Forms.Grid.GridCellActivateAction.ClickOnCell
        Me.WinDataGridCargosEliminados.AllowDragSelectedCols = True
        Me.WinDataGridCargosEliminados.AllowResizeToFit = False
        Me.WinDataGridCargosEliminados.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.WinDataGridCargosEliminados.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.WinDataGridCargosEliminados.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.WinDataGridCargosEliminados.ControllerOptions = CType(((((Syncfusion.Windows.Forms.Grid.GridControllerOptions.ClickCells Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.DragSelectRowOrColumn) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.ResizeCells) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.SelectCells) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.ExcelLikeSelection), Syncfusion.Windows.Forms.Grid.GridControllerOptions)
        Me.WinDataGridCargosEliminados.ExtendedTextColumns = Nothing
        Me.WinDataGridCargosEliminados.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinDataGridCargosEliminados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinDataGridCargosEliminados.Location = New System.Drawing.Point(8, 16)
        Me.WinDataGridCargosEliminados.Name = "WinDataGridCargosEliminados"
        Me.WinDataGridCargosEliminados.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.WinDataGridCargosEliminados.ResourceKeyForTooltip = Nothing
        Me.WinDataGridCargosEliminados.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.WinDataGridCargosEliminados.ShowHandCursor = True
        Me.WinDataGridCargosEliminados.ShowPopUpForText = False
        Me.WinDataGridCargosEliminados.Size = New System.Drawing.Size(768, 152)
        Me.WinDataGridCargosEliminados.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.WinDataGridCargosEliminados.TabIndex = 20
        GridStyleInfo6.Font.Bold = False
        GridStyleInfo6.Font.Facename = "Tahoma"
        GridStyleInfo6.Font.Italic = False
        GridStyleInfo6.Font.Size = 8.0!
        GridStyleInfo6.Font.Strikeout = False
        GridStyleInfo6.Font.Underline = False
        Me.WinDataGridCargosEliminados.TableStyle = GridStyleInfo6
        Me.WinDataGridCargosEliminados.ThemesEnabled = True
        '
        'FormCargos
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(816, 438)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.groupInfEspecifica)
        Me.Controls.Add(Me.WinDataGridCargos)
        Me.Controls.Add(Me.WinDataGridCargosEliminados)
        Me.MinimumSize = New System.Drawing.Size(280, 128)
        Me.Name = "FormCargos"
        Me.Controls.SetChildIndex(Me.WinDataGridCargosEliminados, 0)
        Me.Controls.SetChildIndex(Me.WinDataGridCargos, 0)
        Me.Controls.SetChildIndex(Me.groupInfEspecifica, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.groupInfEspecifica.ResumeLayout(False)
        CType(Me.WinDataGridCargos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinDataGridCargosEliminados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
