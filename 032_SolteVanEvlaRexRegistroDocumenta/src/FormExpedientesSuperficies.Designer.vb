Partial Class FormExpedientesSuperficies
    Inherits Gui.Forms.WinForm

    'Form invalida a Dispose para limpiar la lista de componentes.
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
    Friend WithEvents GroupSuperficies As Gui.Forms.WinGroupBox
    Friend WithEvents GridSuperficiesPlanta As Gui.Forms.WinDataGrid
    Friend WithEvents GridSuperficies As Gui.Forms.WinDataGrid
    Friend WithEvents WinGroupBox1 As Gui.Forms.WinGroupBox
    Friend WithEvents WinDataGrid1 As Gui.Forms.WinDataGrid
    Friend WithEvents buttonGuardar As Gui.Forms.WinButton
    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents radioAnuladas As Gui.Forms.WinRadioButton
    Friend WithEvents radioHistorico As Gui.Forms.WinRadioButton
    Friend WithEvents radioActuales As Gui.Forms.WinRadioButton
    Friend WithEvents groupVer As Gui.Forms.WinGroupBox
    Friend WithEvents groupDatosTecnicos As Gui.Forms.WinGroupBox
    Friend WithEvents textboxPEM As Gui.Forms.WinTextBox
    Friend WithEvents textboxPMb As Gui.Forms.WinTextBox
    Friend WithEvents labelPMB As Gui.Forms.WinLabel
    Friend WithEvents labelPEM As Gui.Forms.WinLabel
    Friend WithEvents textboxNumeroViviendas As Gui.Forms.WinTextBox
    Friend WithEvents LabelNumeroViviendas As Gui.Forms.WinLabel
    Friend WithEvents LabelSuperficie As Gui.Forms.WinLabel
    Friend WithEvents WinRoundPanel2 As PanelRedondo
    Friend WithEvents buttonAceptar As Gui.Forms.WinButton
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents textboxHonRec As Gui.Forms.WinTextBox
    Friend WithEvents textboxHonReales As Gui.Forms.WinTextBox
    Friend WithEvents textboxHonFinales As Gui.Forms.WinTextBox
    Friend WithEvents textBoxSuperficie As Gui.Forms.WinTextBox
    Friend WithEvents labelHonRealTotal As Gui.Forms.WinLabel
    Friend WithEvents LabelHonFinTotal As Gui.Forms.WinLabel
    Friend WithEvents LabelHonRecTotal As Gui.Forms.WinLabel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridStyleInfo2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridStyleInfo3 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GroupSuperficies = New Gui.Forms.WinGroupBox
        Me.groupVer = New Gui.Forms.WinGroupBox
        Me.radioAnuladas = New Gui.Forms.WinRadioButton
        Me.radioHistorico = New Gui.Forms.WinRadioButton
        Me.radioActuales = New Gui.Forms.WinRadioButton
        Me.WinGroupBox1 = New Gui.Forms.WinGroupBox
        Me.WinDataGrid1 = New Gui.Forms.WinDataGrid
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo
        Me.buttonGuardar = New Gui.Forms.WinButton
        Me.GridSuperficies = New Gui.Forms.WinDataGrid
        Me.GridSuperficiesPlanta = New Gui.Forms.WinDataGrid
        Me.groupDatosTecnicos = New Gui.Forms.WinGroupBox
        Me.textBoxSuperficie = New Gui.Forms.WinTextBox
        Me.textboxHonReales = New Gui.Forms.WinTextBox
        Me.textboxHonFinales = New Gui.Forms.WinTextBox
        Me.textboxHonRec = New Gui.Forms.WinTextBox
        Me.WinRoundPanel2 = New SolteVan.EvlaRex.PanelRedondo
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.LabelSuperficie = New Gui.Forms.WinLabel
        Me.labelHonRealTotal = New Gui.Forms.WinLabel
        Me.LabelHonFinTotal = New Gui.Forms.WinLabel
        Me.LabelHonRecTotal = New Gui.Forms.WinLabel
        Me.LabelNumeroViviendas = New Gui.Forms.WinLabel
        Me.textboxNumeroViviendas = New Gui.Forms.WinTextBox
        Me.labelPEM = New Gui.Forms.WinLabel
        Me.labelPMB = New Gui.Forms.WinLabel
        Me.textboxPEM = New Gui.Forms.WinTextBox
        Me.textboxPMb = New Gui.Forms.WinTextBox
        Me.GroupSuperficies.SuspendLayout()
        Me.groupVer.SuspendLayout()
        Me.WinGroupBox1.SuspendLayout()
        CType(Me.WinDataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WinRoundPanel1.SuspendLayout()
        CType(Me.GridSuperficies, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridSuperficiesPlanta, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupDatosTecnicos.SuspendLayout()
        Me.WinRoundPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupSuperficies
        '
        Me.GroupSuperficies.Controls.Add(Me.groupVer)
        Me.GroupSuperficies.Controls.Add(Me.WinGroupBox1)
        Me.GroupSuperficies.Controls.Add(Me.WinRoundPanel1)
        Me.GroupSuperficies.Controls.Add(Me.GridSuperficies)
        Me.GroupSuperficies.Controls.Add(Me.GridSuperficiesPlanta)
        Me.GroupSuperficies.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupSuperficies.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupSuperficies.Location = New System.Drawing.Point(16, 16)
        Me.GroupSuperficies.Name = "GroupSuperficies"
        Me.GroupSuperficies.Size = New System.Drawing.Size(776, 328)
        Me.GroupSuperficies.TabIndex = 8
        Me.GroupSuperficies.TabStop = False
        Me.GroupSuperficies.text = "Superficies"
        '
        'groupVer
        '
        Me.groupVer.Controls.Add(Me.radioAnuladas)
        Me.groupVer.Controls.Add(Me.radioHistorico)
        Me.groupVer.Controls.Add(Me.radioActuales)
        Me.groupVer.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupVer.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupVer.Location = New System.Drawing.Point(8, 272)
        Me.groupVer.Name = "groupVer"
        Me.groupVer.Size = New System.Drawing.Size(264, 48)
        Me.groupVer.TabIndex = 21
        Me.groupVer.TabStop = False
        Me.groupVer.Tag = "Borrar esta group box,solo está para probar"
        Me.groupVer.text = "Ver"
        '
        'radioAnuladas
        '
        Me.radioAnuladas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioAnuladas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioAnuladas.Location = New System.Drawing.Point(168, 16)
        Me.radioAnuladas.Name = "radioAnuladas"
        Me.radioAnuladas.ResourceKeyForTooltip = Nothing
        Me.radioAnuladas.Size = New System.Drawing.Size(80, 16)
        Me.radioAnuladas.TabIndex = 23
        Me.radioAnuladas.TabStop = True
        Me.radioAnuladas.Text = "Anuladas"
        Me.radioAnuladas.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'radioHistorico
        '
        Me.radioHistorico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioHistorico.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioHistorico.Location = New System.Drawing.Point(88, 16)
        Me.radioHistorico.Name = "radioHistorico"
        Me.radioHistorico.ResourceKeyForTooltip = Nothing
        Me.radioHistorico.Size = New System.Drawing.Size(80, 16)
        Me.radioHistorico.TabIndex = 22
        Me.radioHistorico.TabStop = True
        Me.radioHistorico.Text = "Historico"
        Me.radioHistorico.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'radioActuales
        '
        Me.radioActuales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioActuales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioActuales.Location = New System.Drawing.Point(16, 16)
        Me.radioActuales.Name = "radioActuales"
        Me.radioActuales.ResourceKeyForTooltip = Nothing
        Me.radioActuales.Size = New System.Drawing.Size(72, 16)
        Me.radioActuales.TabIndex = 21
        Me.radioActuales.TabStop = True
        Me.radioActuales.Text = "Actuales"
        Me.radioActuales.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'WinGroupBox1
        '
        Me.WinGroupBox1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.WinGroupBox1.Controls.Add(Me.WinDataGrid1)
        Me.WinGroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinGroupBox1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinGroupBox1.Location = New System.Drawing.Point(160, 312)
        Me.WinGroupBox1.Name = "WinGroupBox1"
        Me.WinGroupBox1.Size = New System.Drawing.Size(96, 24)
        Me.WinGroupBox1.TabIndex = 17
        Me.WinGroupBox1.TabStop = False
        Me.WinGroupBox1.Tag = "Borrar esta group box,solo está para probar"
        Me.WinGroupBox1.text = "intermedia"
        Me.WinGroupBox1.Visible = False
        '
        'WinDataGrid1
        '
        Me.WinDataGrid1.AllowDragSelectedCols = True
        Me.WinDataGrid1.AllowResizeToFit = False
        Me.WinDataGrid1.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.WinDataGrid1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.WinDataGrid1.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.WinDataGrid1.ExtendedTextColumns = Nothing
        Me.WinDataGrid1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinDataGrid1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinDataGrid1.Location = New System.Drawing.Point(16, 24)
        Me.WinDataGrid1.Name = "WinDataGrid1"
        Me.WinDataGrid1.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.WinDataGrid1.ResourceKeyForTooltip = Nothing
        Me.WinDataGrid1.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.WinDataGrid1.ShowHandCursor = False
        Me.WinDataGrid1.ShowPopUpForText = False
        Me.WinDataGrid1.Size = New System.Drawing.Size(64, 0)
        Me.WinDataGrid1.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.WinDataGrid1.TabIndex = 6
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.WinDataGrid1.TableStyle = GridStyleInfo1
        Me.WinDataGrid1.ThemesEnabled = True
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.buttonGuardar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(656, 280)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(104, 40)
        Me.WinRoundPanel1.TabIndex = 16
        '
        'buttonGuardar
        '
        Me.buttonGuardar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonGuardar.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(8, 8)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(88, 24)
        Me.buttonGuardar.TabIndex = 5
        Me.buttonGuardar.Text = "Salvar Cambios"
        '
        'GridSuperficies
        '
        Me.GridSuperficies.AllowDragSelectedCols = True
        Me.GridSuperficies.AllowResizeToFit = False
        Me.GridSuperficies.AllowSelection = CType(207, Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.GridSuperficies.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridSuperficies.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GridSuperficies.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridSuperficies.ExtendedTextColumns = Nothing
        Me.GridSuperficies.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridSuperficies.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridSuperficies.Location = New System.Drawing.Point(8, 24)
        Me.GridSuperficies.Name = "GridSuperficies"
        Me.GridSuperficies.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridSuperficies.ResourceKeyForTooltip = Nothing
        Me.GridSuperficies.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridSuperficies.ShowHandCursor = False
        Me.GridSuperficies.ShowPopUpForText = False
        Me.GridSuperficies.Size = New System.Drawing.Size(760, 248)
        Me.GridSuperficies.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridSuperficies.TabIndex = 15
        GridStyleInfo2.Font.Bold = False
        GridStyleInfo2.Font.Facename = "Tahoma"
        GridStyleInfo2.Font.Italic = False
        GridStyleInfo2.Font.Size = 8.0!
        GridStyleInfo2.Font.Strikeout = False
        GridStyleInfo2.Font.Underline = False
        Me.GridSuperficies.TableStyle = GridStyleInfo2
        Me.GridSuperficies.ThemesEnabled = True
        '
        'GridSuperficiesPlanta
        '
        Me.GridSuperficiesPlanta.AllowDragSelectedCols = True
        Me.GridSuperficiesPlanta.AllowResizeToFit = False
        Me.GridSuperficiesPlanta.AllowSelection = CType(207, Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.GridSuperficiesPlanta.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridSuperficiesPlanta.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GridSuperficiesPlanta.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridSuperficiesPlanta.EnableEdit = False
        Me.GridSuperficiesPlanta.ExtendedTextColumns = Nothing
        Me.GridSuperficiesPlanta.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridSuperficiesPlanta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridSuperficiesPlanta.Location = New System.Drawing.Point(8, 24)
        Me.GridSuperficiesPlanta.Name = "GridSuperficiesPlanta"
        Me.GridSuperficiesPlanta.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridSuperficiesPlanta.ResourceKeyForTooltip = Nothing
        Me.GridSuperficiesPlanta.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridSuperficiesPlanta.ShowHandCursor = False
        Me.GridSuperficiesPlanta.ShowPopUpForText = False
        Me.GridSuperficiesPlanta.Size = New System.Drawing.Size(760, 248)
        Me.GridSuperficiesPlanta.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridSuperficiesPlanta.TabIndex = 14
        GridStyleInfo3.Font.Bold = False
        GridStyleInfo3.Font.Facename = "Tahoma"
        GridStyleInfo3.Font.Italic = False
        GridStyleInfo3.Font.Size = 8.0!
        GridStyleInfo3.Font.Strikeout = False
        GridStyleInfo3.Font.Underline = False
        Me.GridSuperficiesPlanta.TableStyle = GridStyleInfo3
        Me.GridSuperficiesPlanta.ThemesEnabled = True
        Me.GridSuperficiesPlanta.Visible = False
        '
        'groupDatosTecnicos
        '
        Me.groupDatosTecnicos.Controls.Add(Me.textBoxSuperficie)
        Me.groupDatosTecnicos.Controls.Add(Me.textboxHonReales)
        Me.groupDatosTecnicos.Controls.Add(Me.textboxHonFinales)
        Me.groupDatosTecnicos.Controls.Add(Me.textboxHonRec)
        Me.groupDatosTecnicos.Controls.Add(Me.WinRoundPanel2)
        Me.groupDatosTecnicos.Controls.Add(Me.LabelSuperficie)
        Me.groupDatosTecnicos.Controls.Add(Me.labelHonRealTotal)
        Me.groupDatosTecnicos.Controls.Add(Me.LabelHonFinTotal)
        Me.groupDatosTecnicos.Controls.Add(Me.LabelHonRecTotal)
        Me.groupDatosTecnicos.Controls.Add(Me.LabelNumeroViviendas)
        Me.groupDatosTecnicos.Controls.Add(Me.textboxNumeroViviendas)
        Me.groupDatosTecnicos.Controls.Add(Me.labelPEM)
        Me.groupDatosTecnicos.Controls.Add(Me.labelPMB)
        Me.groupDatosTecnicos.Controls.Add(Me.textboxPEM)
        Me.groupDatosTecnicos.Controls.Add(Me.textboxPMb)
        Me.groupDatosTecnicos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupDatosTecnicos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupDatosTecnicos.Location = New System.Drawing.Point(16, 344)
        Me.groupDatosTecnicos.Name = "groupDatosTecnicos"
        Me.groupDatosTecnicos.Size = New System.Drawing.Size(776, 124)
        Me.groupDatosTecnicos.TabIndex = 34
        Me.groupDatosTecnicos.TabStop = False
        Me.groupDatosTecnicos.Tag = "Invisible por el momento"
        Me.groupDatosTecnicos.text = "Datos Expediente"
        '
        'textBoxSuperficie
        '
        Me.textBoxSuperficie.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textBoxSuperficie.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxSuperficie.DecimalNumber = 0R
        Me.textBoxSuperficie.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxSuperficie.Location = New System.Drawing.Point(640, 24)
        Me.textBoxSuperficie.Name = "textBoxSuperficie"
        Me.textBoxSuperficie.NumberOfDecimalDigits = 2
        Me.textBoxSuperficie.ReadOnly = True
        Me.textBoxSuperficie.ResourceKeyForTooltip = Nothing
        Me.textBoxSuperficie.Size = New System.Drawing.Size(88, 24)
        Me.textBoxSuperficie.StoreDecimalNumber = True
        Me.textBoxSuperficie.TabIndex = 59
        Me.textBoxSuperficie.Text = ""
        '
        'textboxHonReales
        '
        Me.textboxHonReales.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxHonReales.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxHonReales.DecimalNumber = 0R
        Me.textboxHonReales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxHonReales.Location = New System.Drawing.Point(416, 88)
        Me.textboxHonReales.Name = "textboxHonReales"
        Me.textboxHonReales.NumberOfDecimalDigits = 2
        Me.textboxHonReales.ReadOnly = True
        Me.textboxHonReales.ResourceKeyForTooltip = Nothing
        Me.textboxHonReales.Size = New System.Drawing.Size(88, 24)
        Me.textboxHonReales.StoreDecimalNumber = True
        Me.textboxHonReales.TabIndex = 58
        Me.textboxHonReales.Text = ""
        '
        'textboxHonFinales
        '
        Me.textboxHonFinales.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxHonFinales.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxHonFinales.DecimalNumber = 0R
        Me.textboxHonFinales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxHonFinales.Location = New System.Drawing.Point(416, 56)
        Me.textboxHonFinales.Name = "textboxHonFinales"
        Me.textboxHonFinales.NumberOfDecimalDigits = 2
        Me.textboxHonFinales.ReadOnly = True
        Me.textboxHonFinales.ResourceKeyForTooltip = Nothing
        Me.textboxHonFinales.Size = New System.Drawing.Size(88, 24)
        Me.textboxHonFinales.StoreDecimalNumber = True
        Me.textboxHonFinales.TabIndex = 57
        Me.textboxHonFinales.Text = ""
        '
        'textboxHonRec
        '
        Me.textboxHonRec.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxHonRec.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxHonRec.DecimalNumber = 0R
        Me.textboxHonRec.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxHonRec.Location = New System.Drawing.Point(416, 24)
        Me.textboxHonRec.Name = "textboxHonRec"
        Me.textboxHonRec.NumberOfDecimalDigits = 2
        Me.textboxHonRec.ReadOnly = True
        Me.textboxHonRec.ResourceKeyForTooltip = Nothing
        Me.textboxHonRec.Size = New System.Drawing.Size(88, 24)
        Me.textboxHonRec.StoreDecimalNumber = True
        Me.textboxHonRec.TabIndex = 56
        Me.textboxHonRec.Text = ""
        '
        'WinRoundPanel2
        '
        Me.WinRoundPanel2.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel2.Controls.Add(Me.buttonAceptar)
        Me.WinRoundPanel2.Controls.Add(Me.buttonCancelar)
        Me.WinRoundPanel2.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel2.Location = New System.Drawing.Point(544, 64)
        Me.WinRoundPanel2.Name = "WinRoundPanel2"
        Me.WinRoundPanel2.Size = New System.Drawing.Size(184, 40)
        Me.WinRoundPanel2.TabIndex = 55
        '
        'buttonAceptar
        '
        Me.buttonAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonAceptar.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.buttonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAceptar.Location = New System.Drawing.Point(8, 8)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.ResourceKeyForBgImage = Nothing
        Me.buttonAceptar.ResourceKeyForTooltip = Nothing
        Me.buttonAceptar.Size = New System.Drawing.Size(80, 24)
        Me.buttonAceptar.TabIndex = 21
        Me.buttonAceptar.Text = "Aceptar"
        '
        'buttonCancelar
        '
        Me.buttonCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCancelar.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(96, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(80, 24)
        Me.buttonCancelar.TabIndex = 20
        Me.buttonCancelar.Text = "Cancelar"
        '
        'LabelSuperficie
        '
        Me.LabelSuperficie.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.LabelSuperficie.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelSuperficie.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSuperficie.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelSuperficie.Location = New System.Drawing.Point(568, 24)
        Me.LabelSuperficie.Multiline = True
        Me.LabelSuperficie.Name = "LabelSuperficie"
        Me.LabelSuperficie.ReadOnly = True
        Me.LabelSuperficie.ResourceKeyForTooltip = Nothing
        Me.LabelSuperficie.Size = New System.Drawing.Size(72, 24)
        Me.LabelSuperficie.TabIndex = 53
        Me.LabelSuperficie.TabStop = False
        Me.LabelSuperficie.Text = "Superficie:"
        '
        'labelHonRealTotal
        '
        Me.labelHonRealTotal.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelHonRealTotal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelHonRealTotal.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelHonRealTotal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelHonRealTotal.Location = New System.Drawing.Point(280, 88)
        Me.labelHonRealTotal.Multiline = True
        Me.labelHonRealTotal.Name = "labelHonRealTotal"
        Me.labelHonRealTotal.ReadOnly = True
        Me.labelHonRealTotal.ResourceKeyForTooltip = Nothing
        Me.labelHonRealTotal.Size = New System.Drawing.Size(128, 24)
        Me.labelHonRealTotal.TabIndex = 51
        Me.labelHonRealTotal.TabStop = False
        Me.labelHonRealTotal.Text = "Hon. Reales Totales:"
        Me.labelHonRealTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabelHonFinTotal
        '
        Me.LabelHonFinTotal.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelHonFinTotal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelHonFinTotal.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelHonFinTotal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelHonFinTotal.Location = New System.Drawing.Point(280, 56)
        Me.LabelHonFinTotal.Multiline = True
        Me.LabelHonFinTotal.Name = "LabelHonFinTotal"
        Me.LabelHonFinTotal.ReadOnly = True
        Me.LabelHonFinTotal.ResourceKeyForTooltip = Nothing
        Me.LabelHonFinTotal.Size = New System.Drawing.Size(128, 24)
        Me.LabelHonFinTotal.TabIndex = 49
        Me.LabelHonFinTotal.TabStop = False
        Me.LabelHonFinTotal.Text = "Hon. Finales Totales:"
        Me.LabelHonFinTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabelHonRecTotal
        '
        Me.LabelHonRecTotal.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelHonRecTotal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelHonRecTotal.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelHonRecTotal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelHonRecTotal.Location = New System.Drawing.Point(280, 24)
        Me.LabelHonRecTotal.Multiline = True
        Me.LabelHonRecTotal.Name = "LabelHonRecTotal"
        Me.LabelHonRecTotal.ReadOnly = True
        Me.LabelHonRecTotal.ResourceKeyForTooltip = Nothing
        Me.LabelHonRecTotal.Size = New System.Drawing.Size(128, 24)
        Me.LabelHonRecTotal.TabIndex = 47
        Me.LabelHonRecTotal.TabStop = False
        Me.LabelHonRecTotal.Text = "Hon. Recomendados Totales:"
        Me.LabelHonRecTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabelNumeroViviendas
        '
        Me.LabelNumeroViviendas.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelNumeroViviendas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelNumeroViviendas.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelNumeroViviendas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelNumeroViviendas.Location = New System.Drawing.Point(16, 88)
        Me.LabelNumeroViviendas.Multiline = True
        Me.LabelNumeroViviendas.Name = "LabelNumeroViviendas"
        Me.LabelNumeroViviendas.ReadOnly = True
        Me.LabelNumeroViviendas.ResourceKeyForTooltip = Nothing
        Me.LabelNumeroViviendas.Size = New System.Drawing.Size(88, 24)
        Me.LabelNumeroViviendas.TabIndex = 39
        Me.LabelNumeroViviendas.TabStop = False
        Me.LabelNumeroViviendas.Text = "Nº Viviendas:"
        Me.LabelNumeroViviendas.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'textboxNumeroViviendas
        '
        Me.textboxNumeroViviendas.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxNumeroViviendas.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxNumeroViviendas.DecimalNumber = 0R
        Me.textboxNumeroViviendas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNumeroViviendas.Location = New System.Drawing.Point(104, 88)
        Me.textboxNumeroViviendas.Name = "textboxNumeroViviendas"
        Me.textboxNumeroViviendas.NumberOfDecimalDigits = 0
        Me.textboxNumeroViviendas.ResourceKeyForTooltip = Nothing
        Me.textboxNumeroViviendas.Size = New System.Drawing.Size(88, 24)
        Me.textboxNumeroViviendas.StoreDecimalNumber = True
        Me.textboxNumeroViviendas.TabIndex = 38
        Me.textboxNumeroViviendas.Text = ""
        '
        'labelPEM
        '
        Me.labelPEM.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelPEM.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPEM.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPEM.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPEM.Location = New System.Drawing.Point(64, 56)
        Me.labelPEM.Multiline = True
        Me.labelPEM.Name = "labelPEM"
        Me.labelPEM.ReadOnly = True
        Me.labelPEM.ResourceKeyForTooltip = Nothing
        Me.labelPEM.Size = New System.Drawing.Size(40, 24)
        Me.labelPEM.TabIndex = 37
        Me.labelPEM.TabStop = False
        Me.labelPEM.Text = "PEM:"
        Me.labelPEM.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labelPMB
        '
        Me.labelPMB.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelPMB.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPMB.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPMB.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPMB.Location = New System.Drawing.Point(64, 24)
        Me.labelPMB.Multiline = True
        Me.labelPMB.Name = "labelPMB"
        Me.labelPMB.ReadOnly = True
        Me.labelPMB.ResourceKeyForTooltip = Nothing
        Me.labelPMB.Size = New System.Drawing.Size(40, 24)
        Me.labelPMB.TabIndex = 36
        Me.labelPMB.TabStop = False
        Me.labelPMB.Text = "PMB:"
        Me.labelPMB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'textboxPEM
        '
        Me.textboxPEM.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxPEM.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxPEM.DecimalNumber = 0R
        Me.textboxPEM.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxPEM.Location = New System.Drawing.Point(104, 56)
        Me.textboxPEM.Name = "textboxPEM"
        Me.textboxPEM.NumberOfDecimalDigits = 2
        Me.textboxPEM.ResourceKeyForTooltip = Nothing
        Me.textboxPEM.Size = New System.Drawing.Size(88, 24)
        Me.textboxPEM.StoreDecimalNumber = True
        Me.textboxPEM.TabIndex = 35
        Me.textboxPEM.Text = ""
        '
        'textboxPMb
        '
        Me.textboxPMb.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxPMb.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxPMb.DecimalNumber = 0R
        Me.textboxPMb.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxPMb.Location = New System.Drawing.Point(104, 24)
        Me.textboxPMb.Name = "textboxPMb"
        Me.textboxPMb.NumberOfDecimalDigits = 2
        Me.textboxPMb.ResourceKeyForTooltip = Nothing
        Me.textboxPMb.Size = New System.Drawing.Size(88, 24)
        Me.textboxPMb.StoreDecimalNumber = True
        Me.textboxPMb.TabIndex = 34
        Me.textboxPMb.Text = ""
        '
        'FormExpedientesSuperficies
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(832, 510)
        Me.Controls.Add(Me.groupDatosTecnicos)
        Me.Controls.Add(Me.GroupSuperficies)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormExpedientesSuperficies"
        Me.Text = "Superficies y datos del Expediente"
        Me.Controls.SetChildIndex(Me.GroupSuperficies, 0)
        Me.Controls.SetChildIndex(Me.groupDatosTecnicos, 0)
        Me.GroupSuperficies.ResumeLayout(False)
        Me.groupVer.ResumeLayout(False)
        Me.WinGroupBox1.ResumeLayout(False)
        CType(Me.WinDataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WinRoundPanel1.ResumeLayout(False)
        CType(Me.GridSuperficies, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridSuperficiesPlanta, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupDatosTecnicos.ResumeLayout(False)
        Me.WinRoundPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
