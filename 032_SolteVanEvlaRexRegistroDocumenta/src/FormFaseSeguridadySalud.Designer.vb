Imports Gui.Forms

Partial Public Class FormFaseSeguridadySalud
    Inherits WinForm

    Private components As System.ComponentModel.IContainer

    Friend WithEvents labelFechaEntrada As WinLabel
    Friend WithEvents labelFechaVisado As WinLabel
    Friend WithEvents labelColegiados As WinLabel
    Friend WithEvents panelBotones As PanelRedondo
    Friend WithEvents buttonGuardar As WinButton
    Friend WithEvents labelTipoESS As Gui.Forms.WinLabel
    Friend WithEvents gridOtrosAutores As WinDataGrid
    Friend WithEvents gridColegiados As WinDataGrid
    Friend WithEvents labelOtrosAutores As WinLabel
    Friend WithEvents groupParticipantes As Gui.Forms.WinGroupBox
    Friend WithEvents groupDatosGeneralesESS As Gui.Forms.WinGroupBox
    Friend WithEvents comboTipoFase As Gui.Forms.WinComboBox
    Friend WithEvents labelResponsable As Gui.Forms.WinLabel
    Friend WithEvents comboResponsable As Gui.Forms.WinComboBox
    Friend WithEvents labelTextoDescriptivo As Gui.Forms.WinLabel
    Friend WithEvents rtextTextoDescriptivo As Gui.Forms.WinRichTextBox
    Friend WithEvents dtPickerMuestraFechaEntrada As Gui.Forms.WinDateTimePicker
    Friend WithEvents textFechaVisado As Gui.Forms.WinTextBox
    Friend WithEvents LabelOrden As Gui.Forms.WinLabel
    Friend WithEvents TextBoxOrden As Gui.Forms.WinTextBox
    Friend WithEvents ButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents textCodigoExpediente As Gui.Forms.WinTextBox
    Friend WithEvents textDocumento As Gui.Forms.WinTextBox
    Friend WithEvents labelExpediente As Gui.Forms.WinLabel
    Friend WithEvents labelDocumento As Gui.Forms.WinLabel

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Código generado por el Diseñador de Windows Forms "

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridStyleInfo2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.groupDatosGeneralesESS = New Gui.Forms.WinGroupBox
        Me.TextBoxOrden = New Gui.Forms.WinTextBox
        Me.LabelOrden = New Gui.Forms.WinLabel
        Me.textFechaVisado = New Gui.Forms.WinTextBox
        Me.dtPickerMuestraFechaEntrada = New Gui.Forms.WinDateTimePicker
        Me.rtextTextoDescriptivo = New Gui.Forms.WinRichTextBox
        Me.labelTextoDescriptivo = New Gui.Forms.WinLabel
        Me.comboResponsable = New Gui.Forms.WinComboBox
        Me.labelResponsable = New Gui.Forms.WinLabel
        Me.comboTipoFase = New Gui.Forms.WinComboBox
        Me.labelFechaVisado = New Gui.Forms.WinLabel
        Me.labelFechaEntrada = New Gui.Forms.WinLabel
        Me.labelTipoESS = New Gui.Forms.WinLabel
        Me.gridOtrosAutores = New Gui.Forms.WinDataGrid
        Me.gridColegiados = New Gui.Forms.WinDataGrid
        Me.labelOtrosAutores = New Gui.Forms.WinLabel
        Me.labelColegiados = New Gui.Forms.WinLabel
        Me.panelBotones = New SolteVan.EvlaRex.PanelRedondo
        Me.ButtonCancelar = New Gui.Forms.WinButton
        Me.buttonGuardar = New Gui.Forms.WinButton
        Me.groupParticipantes = New Gui.Forms.WinGroupBox
        Me.textCodigoExpediente = New Gui.Forms.WinTextBox
        Me.textDocumento = New Gui.Forms.WinTextBox
        Me.labelExpediente = New Gui.Forms.WinLabel
        Me.labelDocumento = New Gui.Forms.WinLabel
        Me.groupDatosGeneralesESS.SuspendLayout()
        CType(Me.gridOtrosAutores, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridColegiados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelBotones.SuspendLayout()
        Me.groupParticipantes.SuspendLayout()
        Me.SuspendLayout()
        '
        'groupDatosGeneralesESS
        '
        Me.groupDatosGeneralesESS.AllowChangeColor = False
        Me.groupDatosGeneralesESS.Controls.Add(Me.TextBoxOrden)
        Me.groupDatosGeneralesESS.Controls.Add(Me.LabelOrden)
        Me.groupDatosGeneralesESS.Controls.Add(Me.textFechaVisado)
        Me.groupDatosGeneralesESS.Controls.Add(Me.dtPickerMuestraFechaEntrada)
        Me.groupDatosGeneralesESS.Controls.Add(Me.rtextTextoDescriptivo)
        Me.groupDatosGeneralesESS.Controls.Add(Me.labelTextoDescriptivo)
        Me.groupDatosGeneralesESS.Controls.Add(Me.comboResponsable)
        Me.groupDatosGeneralesESS.Controls.Add(Me.labelResponsable)
        Me.groupDatosGeneralesESS.Controls.Add(Me.comboTipoFase)
        Me.groupDatosGeneralesESS.Controls.Add(Me.labelFechaVisado)
        Me.groupDatosGeneralesESS.Controls.Add(Me.labelFechaEntrada)
        Me.groupDatosGeneralesESS.Controls.Add(Me.labelTipoESS)
        Me.groupDatosGeneralesESS.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupDatosGeneralesESS.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupDatosGeneralesESS.Location = New System.Drawing.Point(8, 48)
        Me.groupDatosGeneralesESS.Name = "groupDatosGeneralesESS"
        Me.groupDatosGeneralesESS.Size = New System.Drawing.Size(728, 192)
        Me.groupDatosGeneralesESS.TabIndex = 7
        Me.groupDatosGeneralesESS.TabStop = False
        Me.groupDatosGeneralesESS.text = "Datos Generales ESS:"
        '
        'TextBoxOrden
        '
        Me.TextBoxOrden.AllowChangeColor = False
        Me.TextBoxOrden.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxOrden.DecimalNumber = 0
        Me.TextBoxOrden.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxOrden.Location = New System.Drawing.Point(608, 72)
        Me.TextBoxOrden.Name = "TextBoxOrden"
        Me.TextBoxOrden.NumberOfDecimalDigits = 2
        Me.TextBoxOrden.ResourceKeyForTooltip = Nothing
        Me.TextBoxOrden.Size = New System.Drawing.Size(48, 24)
        Me.TextBoxOrden.StoreDecimalNumber = False
        Me.TextBoxOrden.TabIndex = 18
        Me.TextBoxOrden.Text = ""
        '
        'LabelOrden
        '
        Me.LabelOrden.AllowChangeColor = False
        Me.LabelOrden.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelOrden.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelOrden.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelOrden.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelOrden.Location = New System.Drawing.Point(560, 72)
        Me.LabelOrden.Multiline = True
        Me.LabelOrden.Name = "LabelOrden"
        Me.LabelOrden.ReadOnly = True
        Me.LabelOrden.ResourceKeyForTooltip = Nothing
        Me.LabelOrden.Size = New System.Drawing.Size(48, 23)
        Me.LabelOrden.TabIndex = 17
        Me.LabelOrden.TabStop = False
        Me.LabelOrden.Text = "Orden"
        '
        'textFechaVisado
        '
        Me.textFechaVisado.AllowChangeColor = False
        Me.textFechaVisado.CurrentEditionMode = Gui.EditionModes.None
        Me.textFechaVisado.DecimalNumber = 0
        Me.textFechaVisado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textFechaVisado.Location = New System.Drawing.Point(152, 48)
        Me.textFechaVisado.Name = "textFechaVisado"
        Me.textFechaVisado.NumberOfDecimalDigits = 2
        Me.textFechaVisado.ResourceKeyForTooltip = Nothing
        Me.textFechaVisado.Size = New System.Drawing.Size(120, 24)
        Me.textFechaVisado.StoreDecimalNumber = False
        Me.textFechaVisado.TabIndex = 16
        Me.textFechaVisado.Text = ""
        '
        'dtPickerMuestraFechaEntrada
        '
        Me.dtPickerMuestraFechaEntrada.AllowChangeColor = False
        Me.dtPickerMuestraFechaEntrada.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtPickerMuestraFechaEntrada.CurrentEditionMode = Gui.EditionModes.None
        Me.dtPickerMuestraFechaEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtPickerMuestraFechaEntrada.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPickerMuestraFechaEntrada.Location = New System.Drawing.Point(152, 24)
        Me.dtPickerMuestraFechaEntrada.Name = "dtPickerMuestraFechaEntrada"
        Me.dtPickerMuestraFechaEntrada.Size = New System.Drawing.Size(119, 24)
        Me.dtPickerMuestraFechaEntrada.TabIndex = 5
        '
        'rtextTextoDescriptivo
        '
        Me.rtextTextoDescriptivo.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.rtextTextoDescriptivo.CurrentEditionMode = Gui.EditionModes.None
        Me.rtextTextoDescriptivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rtextTextoDescriptivo.Location = New System.Drawing.Point(152, 136)
        Me.rtextTextoDescriptivo.Name = "rtextTextoDescriptivo"
        Me.rtextTextoDescriptivo.ResourceKeyForTooltip = Nothing
        Me.rtextTextoDescriptivo.Size = New System.Drawing.Size(384, 48)
        Me.rtextTextoDescriptivo.TabIndex = 13
        Me.rtextTextoDescriptivo.Text = ""
        '
        'labelTextoDescriptivo
        '
        Me.labelTextoDescriptivo.AllowChangeColor = False
        Me.labelTextoDescriptivo.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelTextoDescriptivo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTextoDescriptivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTextoDescriptivo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTextoDescriptivo.Location = New System.Drawing.Point(16, 136)
        Me.labelTextoDescriptivo.Multiline = True
        Me.labelTextoDescriptivo.Name = "labelTextoDescriptivo"
        Me.labelTextoDescriptivo.ReadOnly = True
        Me.labelTextoDescriptivo.ResourceKeyForTooltip = Nothing
        Me.labelTextoDescriptivo.Size = New System.Drawing.Size(128, 23)
        Me.labelTextoDescriptivo.TabIndex = 12
        Me.labelTextoDescriptivo.TabStop = False
        Me.labelTextoDescriptivo.Text = "Texto Descriptivo"
        '
        'comboResponsable
        '
        Me.comboResponsable.AllowChangeColor = False
        Me.comboResponsable.AutoComplete = False
        Me.comboResponsable.CurrentEditionMode = Gui.EditionModes.None
        Me.comboResponsable.DisplayMember = Nothing
        Me.comboResponsable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboResponsable.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboResponsable.Location = New System.Drawing.Point(152, 104)
        Me.comboResponsable.Name = "comboResponsable"
        Me.comboResponsable.ResourceKeyForTooltip = Nothing
        Me.comboResponsable.Size = New System.Drawing.Size(384, 24)
        Me.comboResponsable.TabIndex = 11
        Me.comboResponsable.ValueMember = Nothing
        '
        'labelResponsable
        '
        Me.labelResponsable.AllowChangeColor = False
        Me.labelResponsable.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelResponsable.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelResponsable.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelResponsable.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelResponsable.Location = New System.Drawing.Point(16, 104)
        Me.labelResponsable.Multiline = True
        Me.labelResponsable.Name = "labelResponsable"
        Me.labelResponsable.ReadOnly = True
        Me.labelResponsable.ResourceKeyForTooltip = Nothing
        Me.labelResponsable.Size = New System.Drawing.Size(136, 23)
        Me.labelResponsable.TabIndex = 10
        Me.labelResponsable.TabStop = False
        Me.labelResponsable.Text = "Responsable Estudio:"
        '
        'comboTipoFase
        '
        Me.comboTipoFase.AllowChangeColor = False
        Me.comboTipoFase.AutoComplete = False
        Me.comboTipoFase.CurrentEditionMode = Gui.EditionModes.None
        Me.comboTipoFase.DisplayMember = Nothing
        Me.comboTipoFase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTipoFase.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTipoFase.Location = New System.Drawing.Point(152, 72)
        Me.comboTipoFase.Name = "comboTipoFase"
        Me.comboTipoFase.ResourceKeyForTooltip = Nothing
        Me.comboTipoFase.Size = New System.Drawing.Size(384, 24)
        Me.comboTipoFase.TabIndex = 9
        Me.comboTipoFase.ValueMember = Nothing
        '
        'labelFechaVisado
        '
        Me.labelFechaVisado.AllowChangeColor = False
        Me.labelFechaVisado.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelFechaVisado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaVisado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaVisado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaVisado.Location = New System.Drawing.Point(16, 48)
        Me.labelFechaVisado.Multiline = True
        Me.labelFechaVisado.Name = "labelFechaVisado"
        Me.labelFechaVisado.ReadOnly = True
        Me.labelFechaVisado.ResourceKeyForTooltip = Nothing
        Me.labelFechaVisado.Size = New System.Drawing.Size(112, 23)
        Me.labelFechaVisado.TabIndex = 6
        Me.labelFechaVisado.TabStop = False
        Me.labelFechaVisado.Text = "Fecha de Visado:"
        '
        'labelFechaEntrada
        '
        Me.labelFechaEntrada.AllowChangeColor = False
        Me.labelFechaEntrada.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelFechaEntrada.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaEntrada.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaEntrada.Location = New System.Drawing.Point(16, 24)
        Me.labelFechaEntrada.Multiline = True
        Me.labelFechaEntrada.Name = "labelFechaEntrada"
        Me.labelFechaEntrada.ReadOnly = True
        Me.labelFechaEntrada.ResourceKeyForTooltip = Nothing
        Me.labelFechaEntrada.Size = New System.Drawing.Size(121, 23)
        Me.labelFechaEntrada.TabIndex = 4
        Me.labelFechaEntrada.TabStop = False
        Me.labelFechaEntrada.Text = "Fecha de Entrada:"
        '
        'labelTipoESS
        '
        Me.labelTipoESS.AllowChangeColor = False
        Me.labelTipoESS.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelTipoESS.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipoESS.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTipoESS.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTipoESS.Location = New System.Drawing.Point(16, 72)
        Me.labelTipoESS.Multiline = True
        Me.labelTipoESS.Name = "labelTipoESS"
        Me.labelTipoESS.ReadOnly = True
        Me.labelTipoESS.ResourceKeyForTooltip = Nothing
        Me.labelTipoESS.Size = New System.Drawing.Size(104, 23)
        Me.labelTipoESS.TabIndex = 8
        Me.labelTipoESS.TabStop = False
        Me.labelTipoESS.Text = "Tipo Fase:"
        '
        'gridOtrosAutores
        '
        Me.gridOtrosAutores.AllowDragSelectedCols = True
        Me.gridOtrosAutores.AllowResizeToFit = False
        Me.gridOtrosAutores.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.gridOtrosAutores.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridOtrosAutores.ExtendedTextColumns = Nothing
        Me.gridOtrosAutores.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.gridOtrosAutores.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridOtrosAutores.Location = New System.Drawing.Point(16, 160)
        Me.gridOtrosAutores.Name = "gridOtrosAutores"
        Me.gridOtrosAutores.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridOtrosAutores.ResourceKeyForTooltip = Nothing
        Me.gridOtrosAutores.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.gridOtrosAutores.ShowHandCursor = False
        Me.gridOtrosAutores.ShowPopUpForText = False
        Me.gridOtrosAutores.Size = New System.Drawing.Size(696, 80)
        Me.gridOtrosAutores.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.gridOtrosAutores.TabIndex = 16
        GridStyleInfo1.CheckBoxOptions.CheckedValue = CType("1", Object)
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = CType("0", Object)
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 10.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.gridOtrosAutores.TableStyle = GridStyleInfo1
        Me.gridOtrosAutores.Text = "WinDataGrid2"
        Me.gridOtrosAutores.ThemesEnabled = True
        '
        'gridColegiados
        '
        Me.gridColegiados.AllowDragSelectedCols = True
        Me.gridColegiados.AllowResizeToFit = False
        Me.gridColegiados.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.gridColegiados.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridColegiados.ExtendedTextColumns = Nothing
        Me.gridColegiados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.gridColegiados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridColegiados.Location = New System.Drawing.Point(16, 48)
        Me.gridColegiados.Name = "gridColegiados"
        Me.gridColegiados.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridColegiados.ResourceKeyForTooltip = Nothing
        Me.gridColegiados.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.gridColegiados.ShowHandCursor = False
        Me.gridColegiados.ShowPopUpForText = False
        Me.gridColegiados.Size = New System.Drawing.Size(696, 80)
        Me.gridColegiados.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.gridColegiados.TabIndex = 14
        GridStyleInfo2.CheckBoxOptions.CheckedValue = CType("1", Object)
        GridStyleInfo2.CheckBoxOptions.UncheckedValue = CType("0", Object)
        GridStyleInfo2.Font.Bold = False
        GridStyleInfo2.Font.Facename = "Tahoma"
        GridStyleInfo2.Font.Italic = False
        GridStyleInfo2.Font.Size = 10.0!
        GridStyleInfo2.Font.Strikeout = False
        GridStyleInfo2.Font.Underline = False
        Me.gridColegiados.TableStyle = GridStyleInfo2
        Me.gridColegiados.ThemesEnabled = True
        '
        'labelOtrosAutores
        '
        Me.labelOtrosAutores.AllowChangeColor = False
        Me.labelOtrosAutores.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelOtrosAutores.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelOtrosAutores.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelOtrosAutores.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelOtrosAutores.Location = New System.Drawing.Point(16, 136)
        Me.labelOtrosAutores.Multiline = True
        Me.labelOtrosAutores.Name = "labelOtrosAutores"
        Me.labelOtrosAutores.ReadOnly = True
        Me.labelOtrosAutores.ResourceKeyForTooltip = Nothing
        Me.labelOtrosAutores.Size = New System.Drawing.Size(140, 23)
        Me.labelOtrosAutores.TabIndex = 15
        Me.labelOtrosAutores.TabStop = False
        Me.labelOtrosAutores.Text = "Otros Autores"
        '
        'labelColegiados
        '
        Me.labelColegiados.AllowChangeColor = False
        Me.labelColegiados.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelColegiados.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelColegiados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColegiados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColegiados.Location = New System.Drawing.Point(16, 24)
        Me.labelColegiados.Multiline = True
        Me.labelColegiados.Name = "labelColegiados"
        Me.labelColegiados.ReadOnly = True
        Me.labelColegiados.ResourceKeyForTooltip = Nothing
        Me.labelColegiados.Size = New System.Drawing.Size(140, 23)
        Me.labelColegiados.TabIndex = 15
        Me.labelColegiados.TabStop = False
        Me.labelColegiados.Text = "Colegiados"
        '
        'panelBotones
        '
        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.ButtonCancelar)
        Me.panelBotones.Controls.Add(Me.buttonGuardar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(544, 504)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(182, 38)
        Me.panelBotones.TabIndex = 16
        '
        'ButtonCancelar
        '
        Me.ButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.ButtonCancelar.Location = New System.Drawing.Point(96, 7)
        Me.ButtonCancelar.Name = "ButtonCancelar"
        Me.ButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.ButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.ButtonCancelar.Size = New System.Drawing.Size(77, 24)
        Me.ButtonCancelar.TabIndex = 18
        Me.ButtonCancelar.Text = "Cancelar"
        '
        'buttonGuardar
        '
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(8, 7)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(80, 24)
        Me.buttonGuardar.TabIndex = 17
        Me.buttonGuardar.Text = "Guardar"
        '
        'groupParticipantes
        '
        Me.groupParticipantes.AllowChangeColor = False
        Me.groupParticipantes.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.groupParticipantes.Controls.Add(Me.gridOtrosAutores)
        Me.groupParticipantes.Controls.Add(Me.gridColegiados)
        Me.groupParticipantes.Controls.Add(Me.labelColegiados)
        Me.groupParticipantes.Controls.Add(Me.labelOtrosAutores)
        Me.groupParticipantes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupParticipantes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupParticipantes.Location = New System.Drawing.Point(8, 240)
        Me.groupParticipantes.Name = "groupParticipantes"
        Me.groupParticipantes.Size = New System.Drawing.Size(728, 256)
        Me.groupParticipantes.TabIndex = 12
        Me.groupParticipantes.TabStop = False
        Me.groupParticipantes.text = "Participantes"
        '
        'textCodigoExpediente
        '
        Me.textCodigoExpediente.AllowChangeColor = False
        Me.textCodigoExpediente.CurrentEditionMode = Gui.EditionModes.None
        Me.textCodigoExpediente.DecimalNumber = 0
        Me.textCodigoExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textCodigoExpediente.Location = New System.Drawing.Point(96, 16)
        Me.textCodigoExpediente.Name = "textCodigoExpediente"
        Me.textCodigoExpediente.NumberOfDecimalDigits = 2
        Me.textCodigoExpediente.ResourceKeyForTooltip = Nothing
        Me.textCodigoExpediente.Size = New System.Drawing.Size(120, 24)
        Me.textCodigoExpediente.StoreDecimalNumber = False
        Me.textCodigoExpediente.TabIndex = 20
        Me.textCodigoExpediente.Text = ""
        '
        'textDocumento
        '
        Me.textDocumento.AllowChangeColor = False
        Me.textDocumento.CurrentEditionMode = Gui.EditionModes.None
        Me.textDocumento.DecimalNumber = 0
        Me.textDocumento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textDocumento.Location = New System.Drawing.Point(312, 16)
        Me.textDocumento.Name = "textDocumento"
        Me.textDocumento.NumberOfDecimalDigits = 2
        Me.textDocumento.ResourceKeyForTooltip = Nothing
        Me.textDocumento.Size = New System.Drawing.Size(424, 24)
        Me.textDocumento.StoreDecimalNumber = False
        Me.textDocumento.TabIndex = 19
        Me.textDocumento.Text = ""
        '
        'labelExpediente
        '
        Me.labelExpediente.AllowChangeColor = False
        Me.labelExpediente.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelExpediente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelExpediente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelExpediente.Location = New System.Drawing.Point(8, 16)
        Me.labelExpediente.Multiline = True
        Me.labelExpediente.Name = "labelExpediente"
        Me.labelExpediente.ReadOnly = True
        Me.labelExpediente.ResourceKeyForTooltip = Nothing
        Me.labelExpediente.Size = New System.Drawing.Size(88, 24)
        Me.labelExpediente.TabIndex = 17
        Me.labelExpediente.TabStop = False
        Me.labelExpediente.Text = "Expediente:"
        '
        'labelDocumento
        '
        Me.labelDocumento.AllowChangeColor = False
        Me.labelDocumento.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelDocumento.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDocumento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDocumento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDocumento.Location = New System.Drawing.Point(232, 16)
        Me.labelDocumento.Multiline = True
        Me.labelDocumento.Name = "labelDocumento"
        Me.labelDocumento.ReadOnly = True
        Me.labelDocumento.ResourceKeyForTooltip = Nothing
        Me.labelDocumento.Size = New System.Drawing.Size(80, 24)
        Me.labelDocumento.TabIndex = 18
        Me.labelDocumento.TabStop = False
        Me.labelDocumento.Text = "Documento:"
        '
        'FormFaseSeguridadySalud
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(776, 552)
        Me.Controls.Add(Me.textCodigoExpediente)
        Me.Controls.Add(Me.textDocumento)
        Me.Controls.Add(Me.labelExpediente)
        Me.Controls.Add(Me.labelDocumento)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.groupDatosGeneralesESS)
        Me.Controls.Add(Me.groupParticipantes)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FormFaseSeguridadySalud"
        Me.Controls.SetChildIndex(Me.groupParticipantes, 0)
        Me.Controls.SetChildIndex(Me.groupDatosGeneralesESS, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.labelDocumento, 0)
        Me.Controls.SetChildIndex(Me.labelExpediente, 0)
        Me.Controls.SetChildIndex(Me.textDocumento, 0)
        Me.Controls.SetChildIndex(Me.textCodigoExpediente, 0)
        Me.groupDatosGeneralesESS.ResumeLayout(False)
        CType(Me.gridOtrosAutores, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridColegiados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelBotones.ResumeLayout(False)
        Me.groupParticipantes.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
