<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcExploradorExpedientes
Inherits Gui.Forms.WinUserControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim XmlDocument1 As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim XmlSchemaSet1 As New System.Xml.Schema.XmlSchemaSet
        Dim XmlSchemaCompilationSettings1 As New System.Xml.Schema.XmlSchemaCompilationSettings
        Dim XmlDocument2 As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim XmlSchemaSet2 As New System.Xml.Schema.XmlSchemaSet
        Dim XmlSchemaCompilationSettings2 As New System.Xml.Schema.XmlSchemaCompilationSettings
        Me.TreeView = New Gui.Forms.WinTreeView
        Me.ImageListIconos = New System.Windows.Forms.ImageList(Me.components)
        Me.WinTextBoxCodExp = New Gui.Forms.WinTextBox
        Me.WinPictureNuevoExp = New Gui.Forms.WinPictureBox
        Me.WinPictureNuevoDoc = New Gui.Forms.WinPictureBox
        Me.PanelTitulo = New SolteVan.EvlaRex.WinPanelTortafen
        Me.ButtonClosePanelExp = New Gui.Forms.WinImageButton
        Me.buttonVerCampos = New Gui.Forms.WinImageButton
        Me.PanelSeparadorSuperiorInicial = New SolteVan.EvlaRex.WinPanelTortafen
        Me.LabelTitulo = New Gui.Forms.WinLabel
        Me.ButtonShowPanelExpFlotante = New Gui.Forms.WinImageButton
        Me.WinPictureLimpiar = New Gui.Forms.WinPictureBox
        Me.PanelLineaIzquierda = New SolteVan.EvlaRex.WinPanelTortafen
        Me.PanelLineaIzquierdaTitulo = New SolteVan.EvlaRex.WinPanelTortafen
        Me.PanelSeparadorSuperior = New SolteVan.EvlaRex.WinPanelTortafen
        Me.PanelSeparadorIntermedio = New SolteVan.EvlaRex.WinPanelTortafen
        Me.PanelLineaDerecha = New SolteVan.EvlaRex.WinPanelTortafen
        Me.PanelLineaDerechaTitulo = New SolteVan.EvlaRex.WinPanelTortafen
        Me.PanelSeparadorInferior = New SolteVan.EvlaRex.WinPanelTortafen
        Me.WinPictureRefrescar = New Gui.Forms.WinPictureBox
        Me.WinDateTimePickerFechaEntradaI = New Gui.Forms.WinDateTimePicker
        Me.cboVisadores = New Gui.Forms.WinComboBox
        Me.WinToolTip1 = New Gui.Forms.WinToolTip
        Me.TreeViewDocs = New Gui.Forms.WinTreeView
        Me.WinPictureContraer = New Gui.Forms.WinPictureBox
        CType(Me.WinPictureNuevoExp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinPictureNuevoDoc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelTitulo.SuspendLayout()
        CType(Me.ButtonClosePanelExp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.buttonVerCampos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ButtonShowPanelExpFlotante, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinPictureLimpiar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelLineaIzquierda.SuspendLayout()
        Me.PanelLineaDerecha.SuspendLayout()
        CType(Me.WinPictureRefrescar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinPictureContraer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TreeView
        '
        Me.TreeView.AllowChangeColor = False
        Me.TreeView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TreeView.BackColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.TreeView.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeView.DescriptionColumn = ""
        Me.TreeView.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.TreeView.HierarchyDataSet = Nothing
        Me.TreeView.IdColumn = ""
        Me.TreeView.Location = New System.Drawing.Point(2, 51)
        Me.TreeView.Name = "TreeView"
        Me.TreeView.NodeImages = Nothing
        Me.TreeView.ParentIdColumn = ""
        Me.TreeView.ResourceKeyForTooltip = Nothing
        Me.TreeView.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TreeView.RootMode = CType(0, Gui.Forms.WinTreeView.RootDescription)
        Me.TreeView.RootNode = Nothing
        Me.TreeView.RootValue = Nothing
        Me.TreeView.Separator = "\"
        Me.TreeView.SeparatorAtBeginning = False
        Me.TreeView.ShowXMLRootNode = True
        Me.TreeView.Size = New System.Drawing.Size(252, 337)
        Me.TreeView.TabIndex = 2
        Me.TreeView.TableIndex = 0
        Me.TreeView.TableName = Nothing
        Me.TreeView.XMLHierarchyDocument = XmlDocument1
        Me.TreeView.XMLHierarchyFile = ""
        Me.TreeView.XMLHierarchyText = ""
        Me.TreeView.XMLValueAttribute = ""
        '
        'ImageListIconos
        '
        Me.ImageListIconos.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListIconos.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListIconos.TransparentColor = System.Drawing.Color.Transparent
        '
        'WinTextBoxCodExp
        '
        Me.WinTextBoxCodExp.AllowChangeColor = False
        Me.WinTextBoxCodExp.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxCodExp.DecimalNumber = 0
        Me.WinTextBoxCodExp.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinTextBoxCodExp.Location = New System.Drawing.Point(3, 26)
        Me.WinTextBoxCodExp.MaxLength = 25
        Me.WinTextBoxCodExp.Name = "WinTextBoxCodExp"
        Me.WinTextBoxCodExp.NumberOfDecimalDigits = 0
        Me.WinTextBoxCodExp.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxCodExp.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.WinTextBoxCodExp.Size = New System.Drawing.Size(82, 22)
        Me.WinTextBoxCodExp.StoreDecimalNumber = False
        Me.WinTextBoxCodExp.TabIndex = 1
        Me.WinTextBoxCodExp.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'WinPictureNuevoExp
        '
        Me.WinPictureNuevoExp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinPictureNuevoExp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinPictureNuevoExp.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPictureNuevoExp.Location = New System.Drawing.Point(200, 30)
        Me.WinPictureNuevoExp.Name = "WinPictureNuevoExp"
        Me.WinPictureNuevoExp.ResourceKeyForTooltip = "TextExploradorExpedientes"
        Me.WinPictureNuevoExp.Size = New System.Drawing.Size(17, 16)
        Me.WinPictureNuevoExp.TabIndex = 2
        Me.WinPictureNuevoExp.TabStop = False
        '
        'WinPictureNuevoDoc
        '
        Me.WinPictureNuevoDoc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinPictureNuevoDoc.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinPictureNuevoDoc.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPictureNuevoDoc.Location = New System.Drawing.Point(204, 30)
        Me.WinPictureNuevoDoc.Name = "WinPictureNuevoDoc"
        Me.WinPictureNuevoDoc.ResourceKeyForTooltip = "TextGestionVisado"
        Me.WinPictureNuevoDoc.Size = New System.Drawing.Size(14, 16)
        Me.WinPictureNuevoDoc.TabIndex = 3
        Me.WinPictureNuevoDoc.TabStop = False
        '
        'PanelTitulo
        '
        Me.PanelTitulo.AllowChangeColor = False
        Me.PanelTitulo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelTitulo.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(216, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.PanelTitulo.Controls.Add(Me.ButtonClosePanelExp)
        Me.PanelTitulo.Controls.Add(Me.buttonVerCampos)
        Me.PanelTitulo.Controls.Add(Me.PanelSeparadorSuperiorInicial)
        Me.PanelTitulo.Controls.Add(Me.LabelTitulo)
        Me.PanelTitulo.Controls.Add(Me.ButtonShowPanelExpFlotante)
        Me.PanelTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelTitulo.Location = New System.Drawing.Point(1, 0)
        Me.PanelTitulo.Name = "PanelTitulo"
        Me.PanelTitulo.Size = New System.Drawing.Size(254, 21)
        Me.PanelTitulo.TabIndex = 4
        '
        'ButtonClosePanelExp
        '
        Me.ButtonClosePanelExp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClosePanelExp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonClosePanelExp.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClosePanelExp.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ButtonClosePanelExp.Location = New System.Drawing.Point(236, 2)
        Me.ButtonClosePanelExp.Name = "ButtonClosePanelExp"
        Me.ButtonClosePanelExp.ResourceKeyForImage = ""
        Me.ButtonClosePanelExp.ResourceKeyForImageDown = ""
        Me.ButtonClosePanelExp.ResourceKeyForImageOver = ""
        Me.ButtonClosePanelExp.ResourceKeyForText = Nothing
        Me.ButtonClosePanelExp.ResourceKeyForTooltip = Nothing
        Me.ButtonClosePanelExp.Size = New System.Drawing.Size(18, 18)
        Me.ButtonClosePanelExp.TabIndex = 27
        Me.ButtonClosePanelExp.TabStop = False
        '
        'buttonVerCampos
        '
        Me.buttonVerCampos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonVerCampos.Cursor = System.Windows.Forms.Cursors.Hand
        Me.buttonVerCampos.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonVerCampos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.buttonVerCampos.Location = New System.Drawing.Point(210, 2)
        Me.buttonVerCampos.Name = "buttonVerCampos"
        Me.buttonVerCampos.ResourceKeyForImage = ""
        Me.buttonVerCampos.ResourceKeyForImageDown = ""
        Me.buttonVerCampos.ResourceKeyForImageOver = ""
        Me.buttonVerCampos.ResourceKeyForText = Nothing
        Me.buttonVerCampos.ResourceKeyForTooltip = Nothing
        Me.buttonVerCampos.Size = New System.Drawing.Size(32, 18)
        Me.buttonVerCampos.TabIndex = 28
        Me.buttonVerCampos.TabStop = False
        Me.buttonVerCampos.Visible = False
        '
        'PanelSeparadorSuperiorInicial
        '
        Me.PanelSeparadorSuperiorInicial.AllowChangeColor = False
        Me.PanelSeparadorSuperiorInicial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelSeparadorSuperiorInicial.BackColor = System.Drawing.Color.FromArgb(CType(CType(67, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(119, Byte), Integer))
        Me.PanelSeparadorSuperiorInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelSeparadorSuperiorInicial.Location = New System.Drawing.Point(0, 0)
        Me.PanelSeparadorSuperiorInicial.Name = "PanelSeparadorSuperiorInicial"
        Me.PanelSeparadorSuperiorInicial.Size = New System.Drawing.Size(255, 1)
        Me.PanelSeparadorSuperiorInicial.TabIndex = 7
        '
        'LabelTitulo
        '
        Me.LabelTitulo.AllowChangeColor = False
        Me.LabelTitulo.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(216, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.LabelTitulo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelTitulo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(67, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(119, Byte), Integer))
        Me.LabelTitulo.Location = New System.Drawing.Point(18, 4)
        Me.LabelTitulo.Multiline = True
        Me.LabelTitulo.Name = "LabelTitulo"
        Me.LabelTitulo.ReadOnly = True
        Me.LabelTitulo.ResourceKeyForTooltip = Nothing
        Me.LabelTitulo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelTitulo.Size = New System.Drawing.Size(182, 15)
        Me.LabelTitulo.TabIndex = 0
        Me.LabelTitulo.TabStop = False
        Me.LabelTitulo.Text = "Explorador Xestión Visado"
        '
        'ButtonShowPanelExpFlotante
        '
        Me.ButtonShowPanelExpFlotante.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonShowPanelExpFlotante.DialogResult = System.Windows.Forms.DialogResult.None
        Me.ButtonShowPanelExpFlotante.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ButtonShowPanelExpFlotante.Location = New System.Drawing.Point(0, 2)
        Me.ButtonShowPanelExpFlotante.Name = "ButtonShowPanelExpFlotante"
        Me.ButtonShowPanelExpFlotante.ResourceKeyForImage = ""
        Me.ButtonShowPanelExpFlotante.ResourceKeyForImageDown = ""
        Me.ButtonShowPanelExpFlotante.ResourceKeyForImageOver = ""
        Me.ButtonShowPanelExpFlotante.ResourceKeyForText = Nothing
        Me.ButtonShowPanelExpFlotante.ResourceKeyForTooltip = Nothing
        Me.ButtonShowPanelExpFlotante.Size = New System.Drawing.Size(16, 16)
        Me.ButtonShowPanelExpFlotante.TabIndex = 27
        Me.ButtonShowPanelExpFlotante.TabStop = False
        '
        'WinPictureLimpiar
        '
        Me.WinPictureLimpiar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinPictureLimpiar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinPictureLimpiar.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.WinPictureLimpiar.Location = New System.Drawing.Point(236, 31)
        Me.WinPictureLimpiar.Name = "WinPictureLimpiar"
        Me.WinPictureLimpiar.ResourceKeyForTooltip = "TextGestionVisado"
        Me.WinPictureLimpiar.Size = New System.Drawing.Size(16, 16)
        Me.WinPictureLimpiar.TabIndex = 26
        Me.WinPictureLimpiar.TabStop = False
        '
        'PanelLineaIzquierda
        '
        Me.PanelLineaIzquierda.AllowChangeColor = False
        Me.PanelLineaIzquierda.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PanelLineaIzquierda.BackColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(160, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.PanelLineaIzquierda.Controls.Add(Me.PanelLineaIzquierdaTitulo)
        Me.PanelLineaIzquierda.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelLineaIzquierda.Location = New System.Drawing.Point(0, 0)
        Me.PanelLineaIzquierda.Name = "PanelLineaIzquierda"
        Me.PanelLineaIzquierda.Size = New System.Drawing.Size(1, 396)
        Me.PanelLineaIzquierda.TabIndex = 1
        '
        'PanelLineaIzquierdaTitulo
        '
        Me.PanelLineaIzquierdaTitulo.AllowChangeColor = False
        Me.PanelLineaIzquierdaTitulo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PanelLineaIzquierdaTitulo.BackColor = System.Drawing.Color.FromArgb(CType(CType(67, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(119, Byte), Integer))
        Me.PanelLineaIzquierdaTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelLineaIzquierdaTitulo.Location = New System.Drawing.Point(0, 0)
        Me.PanelLineaIzquierdaTitulo.Name = "PanelLineaIzquierdaTitulo"
        Me.PanelLineaIzquierdaTitulo.Size = New System.Drawing.Size(1, 396)
        Me.PanelLineaIzquierdaTitulo.TabIndex = 7
        '
        'PanelSeparadorSuperior
        '
        Me.PanelSeparadorSuperior.AllowChangeColor = False
        Me.PanelSeparadorSuperior.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelSeparadorSuperior.BackColor = System.Drawing.Color.Silver
        Me.PanelSeparadorSuperior.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelSeparadorSuperior.Location = New System.Drawing.Point(0, 20)
        Me.PanelSeparadorSuperior.Name = "PanelSeparadorSuperior"
        Me.PanelSeparadorSuperior.Size = New System.Drawing.Size(255, 0)
        Me.PanelSeparadorSuperior.TabIndex = 1
        '
        'PanelSeparadorIntermedio
        '
        Me.PanelSeparadorIntermedio.AllowChangeColor = False
        Me.PanelSeparadorIntermedio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelSeparadorIntermedio.BackColor = System.Drawing.Color.Silver
        Me.PanelSeparadorIntermedio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelSeparadorIntermedio.Location = New System.Drawing.Point(1, 50)
        Me.PanelSeparadorIntermedio.Name = "PanelSeparadorIntermedio"
        Me.PanelSeparadorIntermedio.Size = New System.Drawing.Size(254, 1)
        Me.PanelSeparadorIntermedio.TabIndex = 1
        '
        'PanelLineaDerecha
        '
        Me.PanelLineaDerecha.AllowChangeColor = False
        Me.PanelLineaDerecha.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelLineaDerecha.BackColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(160, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.PanelLineaDerecha.Controls.Add(Me.PanelLineaDerechaTitulo)
        Me.PanelLineaDerecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelLineaDerecha.Location = New System.Drawing.Point(255, 0)
        Me.PanelLineaDerecha.Name = "PanelLineaDerecha"
        Me.PanelLineaDerecha.Size = New System.Drawing.Size(1, 391)
        Me.PanelLineaDerecha.TabIndex = 5
        '
        'PanelLineaDerechaTitulo
        '
        Me.PanelLineaDerechaTitulo.AllowChangeColor = False
        Me.PanelLineaDerechaTitulo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PanelLineaDerechaTitulo.BackColor = System.Drawing.Color.FromArgb(CType(CType(67, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(119, Byte), Integer))
        Me.PanelLineaDerechaTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelLineaDerechaTitulo.Location = New System.Drawing.Point(0, 0)
        Me.PanelLineaDerechaTitulo.Name = "PanelLineaDerechaTitulo"
        Me.PanelLineaDerechaTitulo.Size = New System.Drawing.Size(1, 396)
        Me.PanelLineaDerechaTitulo.TabIndex = 8
        '
        'PanelSeparadorInferior
        '
        Me.PanelSeparadorInferior.AllowChangeColor = False
        Me.PanelSeparadorInferior.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelSeparadorInferior.BackColor = System.Drawing.Color.FromArgb(CType(CType(67, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(119, Byte), Integer))
        Me.PanelSeparadorInferior.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelSeparadorInferior.Location = New System.Drawing.Point(1, 390)
        Me.PanelSeparadorInferior.Name = "PanelSeparadorInferior"
        Me.PanelSeparadorInferior.Size = New System.Drawing.Size(254, 1)
        Me.PanelSeparadorInferior.TabIndex = 6
        '
        'WinPictureRefrescar
        '
        Me.WinPictureRefrescar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinPictureRefrescar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinPictureRefrescar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPictureRefrescar.Location = New System.Drawing.Point(220, 31)
        Me.WinPictureRefrescar.Name = "WinPictureRefrescar"
        Me.WinPictureRefrescar.ResourceKeyForTooltip = "TextRefrescar"
        Me.WinPictureRefrescar.Size = New System.Drawing.Size(14, 16)
        Me.WinPictureRefrescar.TabIndex = 7
        Me.WinPictureRefrescar.TabStop = False
        '
        'WinDateTimePickerFechaEntradaI
        '
        Me.WinDateTimePickerFechaEntradaI.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaI.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaEntradaI.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaI.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinDateTimePickerFechaEntradaI.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.WinDateTimePickerFechaEntradaI.Location = New System.Drawing.Point(3, 26)
        Me.WinDateTimePickerFechaEntradaI.Name = "WinDateTimePickerFechaEntradaI"
        Me.WinDateTimePickerFechaEntradaI.ShowCheckBox = True
        Me.WinDateTimePickerFechaEntradaI.Size = New System.Drawing.Size(90, 21)
        Me.WinDateTimePickerFechaEntradaI.TabIndex = 0
        Me.WinDateTimePickerFechaEntradaI.Visible = False
        '
        'cboVisadores
        '
        Me.cboVisadores.AllowChangeColor = False
        Me.cboVisadores.AutoComplete = False
        Me.cboVisadores.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.cboVisadores.DisplayMember = Nothing
        Me.cboVisadores.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVisadores.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboVisadores.Location = New System.Drawing.Point(94, 26)
        Me.cboVisadores.Name = "cboVisadores"
        Me.cboVisadores.ResourceKeyForTooltip = Nothing
        Me.cboVisadores.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboVisadores.Size = New System.Drawing.Size(82, 21)
        Me.cboVisadores.Sorted = True
        Me.cboVisadores.TabIndex = 0
        Me.cboVisadores.TextoPrimerElemento = ""
        Me.cboVisadores.ValueMember = Nothing
        Me.cboVisadores.Visible = False
        '
        'WinToolTip1
        '
        Me.WinToolTip1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinToolTip1.Location = New System.Drawing.Point(144, 56)
        Me.WinToolTip1.Name = "WinToolTip1"
        Me.WinToolTip1.Size = New System.Drawing.Size(75, 16)
        Me.WinToolTip1.TabIndex = 24
        Me.WinToolTip1.Text = "WinToolTip1"
        Me.WinToolTip1.Visible = False
        '
        'TreeViewDocs
        '
        Me.TreeViewDocs.AllowChangeColor = False
        Me.TreeViewDocs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeViewDocs.BackColor = System.Drawing.Color.FromArgb(CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.TreeViewDocs.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeViewDocs.DescriptionColumn = ""
        Me.TreeViewDocs.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.TreeViewDocs.HierarchyDataSet = Nothing
        Me.TreeViewDocs.IdColumn = ""
        Me.TreeViewDocs.Location = New System.Drawing.Point(2, 51)
        Me.TreeViewDocs.Name = "TreeViewDocs"
        Me.TreeViewDocs.NodeImages = Nothing
        Me.TreeViewDocs.ParentIdColumn = ""
        Me.TreeViewDocs.ResourceKeyForTooltip = Nothing
        Me.TreeViewDocs.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TreeViewDocs.RootMode = CType(0, Gui.Forms.WinTreeView.RootDescription)
        Me.TreeViewDocs.RootNode = Nothing
        Me.TreeViewDocs.RootValue = Nothing
        Me.TreeViewDocs.Separator = "\"
        Me.TreeViewDocs.SeparatorAtBeginning = False
        Me.TreeViewDocs.ShowXMLRootNode = False
        Me.TreeViewDocs.Size = New System.Drawing.Size(252, 337)
        Me.TreeViewDocs.TabIndex = 25
        Me.TreeViewDocs.TableIndex = 0
        Me.TreeViewDocs.TableName = Nothing
        Me.TreeViewDocs.XMLHierarchyDocument = XmlDocument2
        Me.TreeViewDocs.XMLHierarchyFile = ""
        Me.TreeViewDocs.XMLHierarchyText = ""
        Me.TreeViewDocs.XMLValueAttribute = ""
        '
        'WinPictureContraer
        '
        Me.WinPictureContraer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinPictureContraer.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinPictureContraer.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPictureContraer.Location = New System.Drawing.Point(176, 32)
        Me.WinPictureContraer.Name = "WinPictureContraer"
        Me.WinPictureContraer.ResourceKeyForTooltip = "TextGestionVisado"
        Me.WinPictureContraer.Size = New System.Drawing.Size(11, 16)
        Me.WinPictureContraer.TabIndex = 27
        Me.WinPictureContraer.TabStop = False
        Me.WinPictureContraer.Visible = False
        '
        'UcExploradorExpedientes
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaI)
        Me.Controls.Add(Me.cboVisadores)
        Me.Controls.Add(Me.WinPictureContraer)
        Me.Controls.Add(Me.PanelSeparadorSuperior)
        Me.Controls.Add(Me.WinToolTip1)
        Me.Controls.Add(Me.WinPictureRefrescar)
        Me.Controls.Add(Me.PanelSeparadorInferior)
        Me.Controls.Add(Me.PanelLineaIzquierda)
        Me.Controls.Add(Me.PanelLineaDerecha)
        Me.Controls.Add(Me.TreeView)
        Me.Controls.Add(Me.PanelSeparadorIntermedio)
        Me.Controls.Add(Me.PanelTitulo)
        Me.Controls.Add(Me.WinPictureNuevoDoc)
        Me.Controls.Add(Me.WinPictureNuevoExp)
        Me.Controls.Add(Me.WinPictureLimpiar)
        Me.Controls.Add(Me.TreeViewDocs)
        Me.Controls.Add(Me.WinTextBoxCodExp)
        Me.Name = "UcExploradorExpedientes"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Size = New System.Drawing.Size(256, 391)
        CType(Me.WinPictureNuevoExp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinPictureNuevoDoc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelTitulo.ResumeLayout(False)
        Me.PanelTitulo.PerformLayout()
        CType(Me.ButtonClosePanelExp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.buttonVerCampos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ButtonShowPanelExpFlotante, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinPictureLimpiar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelLineaIzquierda.ResumeLayout(False)
        Me.PanelLineaDerecha.ResumeLayout(False)
        CType(Me.WinPictureRefrescar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinPictureContraer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents TreeView As Gui.Forms.WinTreeView
    Public WithEvents TreeViewDocs As Gui.Forms.WinTreeView
    Friend WithEvents ImageListIconos As System.Windows.Forms.ImageList
    Public WithEvents WinTextBoxCodExp As Gui.Forms.WinTextBox
    Public WithEvents cboVisadores As Gui.Forms.WinComboBox
    Public WithEvents WinDateTimePickerFechaEntradaI As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinPictureNuevoExp As Gui.Forms.WinPictureBox
    Friend WithEvents WinPictureNuevoDoc As Gui.Forms.WinPictureBox
    Friend WithEvents PanelTitulo As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents LabelTitulo As Gui.Forms.WinLabel
    Friend WithEvents PanelSeparadorSuperior As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents PanelSeparadorIntermedio As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents PanelLineaIzquierda As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents PanelLineaDerecha As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents PanelSeparadorInferior As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents PanelSeparadorSuperiorInicial As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents PanelLineaIzquierdaTitulo As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents PanelLineaDerechaTitulo As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents WinPictureRefrescar As Gui.Forms.WinPictureBox
    Friend WithEvents WinToolTip1 As Gui.Forms.WinToolTip
    Friend WithEvents WinPictureLimpiar As Gui.Forms.WinPictureBox
    Friend WithEvents ButtonClosePanelExp As Gui.Forms.WinImageButton
    Friend WithEvents ButtonShowPanelExpFlotante As Gui.Forms.WinImageButton
    Private components As System.ComponentModel.IContainer
    Friend WithEvents buttonVerCampos As Gui.Forms.WinImageButton
    Friend WithEvents WinPictureContraer As Gui.Forms.WinPictureBox

End Class
