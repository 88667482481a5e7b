Imports Gui

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormDirecciones
    Inherits Gui.Forms.WinForm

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

    Public WithEvents GridDirecciones As Forms.WinDataGrid
    Friend WithEvents WinGroupDirecciones As Forms.WinCheckGroup
    Friend WithEvents WinLabelNumero As Forms.WinLabel
    Friend WithEvents WinLabelPiso As Forms.WinLabel
    Friend WithEvents WinLabelPais As Forms.WinLabel
    Friend WithEvents WinLabelRegion As Forms.WinLabel
    Friend WithEvents WinLabelTipoDomicilio As Forms.WinLabel
    Friend WithEvents WinLabelCodPostal As Forms.WinLabel
    Friend WithEvents WinLabelMunicipio As Forms.WinLabel
    Friend WithEvents WinLabelProvincia As Forms.WinLabel
    Friend WithEvents WinLabelCalle As Forms.WinLabel
    Friend WithEvents WinTextBoxCodPostal As Forms.WinTextBox
    Friend WithEvents WinTextBoxPiso As Forms.WinTextBox
    Friend WithEvents WinTextBoxNumero As Forms.WinTextBox
    Friend WithEvents WinTextBoxCalle As Forms.WinTextBox
    Friend WithEvents WinComboProvincia As Forms.WinComboBox
    Friend WithEvents WinComboTipoDomicilio As Forms.WinComboBox
    Friend WithEvents WinComboRegion As Forms.WinComboBox
    Friend WithEvents WinComboPais As Forms.WinComboBox
    Friend WithEvents WinComboMunicipio As Forms.WinComboBox
    Friend WithEvents WinButtonCancelar As Forms.WinButton
    Friend WithEvents WinButtonAceptar As Forms.WinButton
    Friend WithEvents WinRoundPanel1 As Forms.WinRoundPanel
    Friend WithEvents WinRbtEliminados As Forms.WinRadioButton
    Friend WithEvents WinRbtVigentes As Forms.WinRadioButton
    Friend WithEvents btnEliminar As Forms.WinButton
    Friend WithEvents btnEditar As Forms.WinButton
    Friend WithEvents btnNuevo As Forms.WinButton
    Friend WithEvents btnRestaurar As Forms.WinButton
    Friend WithEvents WinListViewDomicilios As Forms.WinListView
    Friend WithEvents CheckBoxEnvios As Forms.WinCheckBox
    Protected Friend WithEvents btnValidarReferencia As Forms.WinButton
    Protected Friend WithEvents txtReferenciaCatastral As Forms.WinTextBox
    Friend WithEvents lbRreferenciaCatastral As Forms.WinLabel
    Friend WithEvents ToolTipDirecciones As System.Windows.Forms.ToolTip
    Friend WithEvents LinkLabel2 As Forms.WinLinkLabel
    Friend WithEvents LinkLabel1 As Forms.WinLinkLabel
    Friend WithEvents LinkLabel4 As Forms.WinLinkLabel
    Friend WithEvents LinkLabel3 As Forms.WinLinkLabel
    Friend WithEvents LinkLabel5 As Forms.WinLinkLabel
    Friend WithEvents WinLabelAlias As Forms.WinLabel
    Friend WithEvents WinTextBoxAlias As Forms.WinTextBox

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim GridStyleInfo2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormDirecciones))
        Me.GridDirecciones = New Gui.Forms.WinDataGrid()
        Me.WinGroupDirecciones = New Gui.Forms.WinCheckGroup(Me.components)
        Me.WinLabelAlias = New Gui.Forms.WinLabel()
        Me.WinTextBoxAlias = New Gui.Forms.WinTextBox()
        Me.LinkLabel5 = New Gui.Forms.WinLinkLabel()
        Me.LinkLabel4 = New Gui.Forms.WinLinkLabel()
        Me.LinkLabel3 = New Gui.Forms.WinLinkLabel()
        Me.LinkLabel2 = New Gui.Forms.WinLinkLabel()
        Me.LinkLabel1 = New Gui.Forms.WinLinkLabel()
        Me.btnValidarReferencia = New Gui.Forms.WinButton()
        Me.txtReferenciaCatastral = New Gui.Forms.WinTextBox()
        Me.lbRreferenciaCatastral = New Gui.Forms.WinLabel()
        Me.WinTextBoxPiso = New Gui.Forms.WinTextBox()
        Me.CheckBoxEnvios = New Gui.Forms.WinCheckBox()
        Me.WinLabelPiso = New Gui.Forms.WinLabel()
        Me.WinLabelNumero = New Gui.Forms.WinLabel()
        Me.WinLabelPais = New Gui.Forms.WinLabel()
        Me.WinLabelRegion = New Gui.Forms.WinLabel()
        Me.WinLabelTipoDomicilio = New Gui.Forms.WinLabel()
        Me.WinLabelCodPostal = New Gui.Forms.WinLabel()
        Me.WinLabelMunicipio = New Gui.Forms.WinLabel()
        Me.WinLabelProvincia = New Gui.Forms.WinLabel()
        Me.WinLabelCalle = New Gui.Forms.WinLabel()
        Me.WinTextBoxCodPostal = New Gui.Forms.WinTextBox()
        Me.WinTextBoxNumero = New Gui.Forms.WinTextBox()
        Me.WinTextBoxCalle = New Gui.Forms.WinTextBox()
        Me.WinComboProvincia = New Gui.Forms.WinComboBox()
        Me.WinComboTipoDomicilio = New Gui.Forms.WinComboBox()
        Me.WinComboRegion = New Gui.Forms.WinComboBox()
        Me.WinComboPais = New Gui.Forms.WinComboBox()
        Me.WinComboMunicipio = New Gui.Forms.WinComboBox()
        Me.WinRoundPanel1 = New Gui.Forms.WinRoundPanel()
        Me.WinButtonCancelar = New Gui.Forms.WinButton()
        Me.WinButtonAceptar = New Gui.Forms.WinButton()
        Me.WinRbtVigentes = New Gui.Forms.WinRadioButton()
        Me.WinRbtEliminados = New Gui.Forms.WinRadioButton()
        Me.btnEliminar = New Gui.Forms.WinButton()
        Me.btnEditar = New Gui.Forms.WinButton()
        Me.btnNuevo = New Gui.Forms.WinButton()
        Me.btnRestaurar = New Gui.Forms.WinButton()
        Me.WinListViewDomicilios = New Gui.Forms.WinListView()
        Me.ToolTipDirecciones = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.GridDirecciones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WinGroupDirecciones.SuspendLayout()
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridDirecciones
        '
        Me.GridDirecciones.AllowDragSelectedCols = True
        Me.GridDirecciones.AllowResizeToFit = False
        Me.GridDirecciones.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridDirecciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridDirecciones.ExtendedTextColumns = Nothing
        Me.GridDirecciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GridDirecciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridDirecciones.Location = New System.Drawing.Point(8, 32)
        Me.GridDirecciones.Name = "GridDirecciones"
        Me.GridDirecciones.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridDirecciones.ResourceKeyForTooltip = Nothing
        Me.GridDirecciones.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridDirecciones.ShowHandCursor = False
        Me.GridDirecciones.ShowPopUpForText = False
        Me.GridDirecciones.Size = New System.Drawing.Size(130, 80)
        Me.GridDirecciones.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        GridStyleInfo2.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo2.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo2.Font.Bold = False
        GridStyleInfo2.Font.Facename = "Tahoma"
        GridStyleInfo2.Font.Italic = False
        GridStyleInfo2.Font.Size = 10.0!
        GridStyleInfo2.Font.Strikeout = False
        GridStyleInfo2.Font.Underline = False
        Me.GridDirecciones.TableStyle = GridStyleInfo2
        Me.GridDirecciones.ThemesEnabled = True
        '
        'WinGroupDirecciones
        '
        Me.WinGroupDirecciones.AllowChangeColor = False
        Me.WinGroupDirecciones.Checked = False
        Me.WinGroupDirecciones.CheckVisible = True
        Me.WinGroupDirecciones.Controls.Add(Me.WinLabelAlias)
        Me.WinGroupDirecciones.Controls.Add(Me.WinTextBoxAlias)
        Me.WinGroupDirecciones.Controls.Add(Me.LinkLabel5)
        Me.WinGroupDirecciones.Controls.Add(Me.LinkLabel4)
        Me.WinGroupDirecciones.Controls.Add(Me.LinkLabel3)
        Me.WinGroupDirecciones.Controls.Add(Me.LinkLabel2)
        Me.WinGroupDirecciones.Controls.Add(Me.LinkLabel1)
        Me.WinGroupDirecciones.Controls.Add(Me.btnValidarReferencia)
        Me.WinGroupDirecciones.Controls.Add(Me.txtReferenciaCatastral)
        Me.WinGroupDirecciones.Controls.Add(Me.lbRreferenciaCatastral)
        Me.WinGroupDirecciones.Controls.Add(Me.WinTextBoxPiso)
        Me.WinGroupDirecciones.Controls.Add(Me.CheckBoxEnvios)
        Me.WinGroupDirecciones.Controls.Add(Me.WinLabelPiso)
        Me.WinGroupDirecciones.Controls.Add(Me.WinLabelNumero)
        Me.WinGroupDirecciones.Controls.Add(Me.WinLabelPais)
        Me.WinGroupDirecciones.Controls.Add(Me.WinLabelRegion)
        Me.WinGroupDirecciones.Controls.Add(Me.WinLabelTipoDomicilio)
        Me.WinGroupDirecciones.Controls.Add(Me.WinLabelCodPostal)
        Me.WinGroupDirecciones.Controls.Add(Me.WinLabelMunicipio)
        Me.WinGroupDirecciones.Controls.Add(Me.WinLabelProvincia)
        Me.WinGroupDirecciones.Controls.Add(Me.WinLabelCalle)
        Me.WinGroupDirecciones.Controls.Add(Me.WinTextBoxCodPostal)
        Me.WinGroupDirecciones.Controls.Add(Me.WinTextBoxNumero)
        Me.WinGroupDirecciones.Controls.Add(Me.WinTextBoxCalle)
        Me.WinGroupDirecciones.Controls.Add(Me.WinComboProvincia)
        Me.WinGroupDirecciones.Controls.Add(Me.WinComboTipoDomicilio)
        Me.WinGroupDirecciones.Controls.Add(Me.WinComboRegion)
        Me.WinGroupDirecciones.Controls.Add(Me.WinComboPais)
        Me.WinGroupDirecciones.Controls.Add(Me.WinComboMunicipio)
        Me.WinGroupDirecciones.enabled = True
        Me.WinGroupDirecciones.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinGroupDirecciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinGroupDirecciones.Location = New System.Drawing.Point(8, 160)
        Me.WinGroupDirecciones.Name = "WinGroupDirecciones"
        Me.WinGroupDirecciones.PictureLocation = New System.Drawing.Point(176, 0)
        Me.WinGroupDirecciones.PictureSize = New System.Drawing.Size(12, 12)
        Me.WinGroupDirecciones.PictureTag = Nothing
        Me.WinGroupDirecciones.PictureVisible = False
        Me.WinGroupDirecciones.Size = New System.Drawing.Size(822, 192)
        Me.WinGroupDirecciones.TabIndex = 5
        Me.WinGroupDirecciones.TabStop = False
        Me.WinGroupDirecciones.text = "Introducir mediante referencia catastral"
        Me.WinGroupDirecciones.text = "Introducir mediante referencia catastral"
        Me.WinGroupDirecciones.UseLabelTitle = True
        Me.WinGroupDirecciones.Visible = False
        '
        'WinLabelAlias
        '
        Me.WinLabelAlias.AllowChangeColor = False
        Me.WinLabelAlias.BackColor = System.Drawing.SystemColors.Control
        Me.WinLabelAlias.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelAlias.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelAlias.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelAlias.Location = New System.Drawing.Point(11, 158)
        Me.WinLabelAlias.Multiline = True
        Me.WinLabelAlias.Name = "WinLabelAlias"
        Me.WinLabelAlias.ReadOnly = True
        Me.WinLabelAlias.ResourceKeyForTooltip = Nothing
        Me.WinLabelAlias.Size = New System.Drawing.Size(64, 20)
        Me.WinLabelAlias.TabIndex = 41
        Me.WinLabelAlias.TabStop = False
        Me.WinLabelAlias.Text = "Alias"
        '
        'WinTextBoxAlias
        '
        Me.WinTextBoxAlias.AllowChangeColor = False
        Me.WinTextBoxAlias.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxAlias.DecimalNumber = CType(0, Long)
        Me.WinTextBoxAlias.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxAlias.Location = New System.Drawing.Point(103, 158)
        Me.WinTextBoxAlias.MaxLength = 250
        Me.WinTextBoxAlias.Name = "WinTextBoxAlias"
        Me.WinTextBoxAlias.NumberOfDecimalDigits = 2
        Me.WinTextBoxAlias.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxAlias.Size = New System.Drawing.Size(361, 24)
        Me.WinTextBoxAlias.StoreDecimalNumber = False
        Me.WinTextBoxAlias.TabIndex = 40
        '
        'LinkLabel5
        '
        Me.LinkLabel5.AutoSize = True
        Me.LinkLabel5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkLabel5.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.LinkLabel5.IsBlinking = False
        Me.LinkLabel5.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LinkLabel5.Location = New System.Drawing.Point(781, 27)
        Me.LinkLabel5.Name = "LinkLabel5"
        Me.LinkLabel5.ResourceKeyForTooltip = Nothing
        Me.LinkLabel5.Size = New System.Drawing.Size(88, 13)
        Me.LinkLabel5.TabIndex = 39
        Me.LinkLabel5.TabStop = True
        Me.LinkLabel5.Tag = ""
        Me.LinkLabel5.Text = "Ir a Google Maps"
        Me.LinkLabel5.Visible = False
        '
        'LinkLabel4
        '
        Me.LinkLabel4.AutoSize = True
        Me.LinkLabel4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkLabel4.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.LinkLabel4.IsBlinking = False
        Me.LinkLabel4.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LinkLabel4.Location = New System.Drawing.Point(687, 27)
        Me.LinkLabel4.Name = "LinkLabel4"
        Me.LinkLabel4.ResourceKeyForTooltip = Nothing
        Me.LinkLabel4.Size = New System.Drawing.Size(88, 13)
        Me.LinkLabel4.TabIndex = 38
        Me.LinkLabel4.TabStop = True
        Me.LinkLabel4.Tag = ""
        Me.LinkLabel4.Text = "Ir a Google Maps"
        Me.LinkLabel4.Visible = False
        '
        'LinkLabel3
        '
        Me.LinkLabel3.AutoSize = True
        Me.LinkLabel3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkLabel3.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.LinkLabel3.IsBlinking = False
        Me.LinkLabel3.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LinkLabel3.Location = New System.Drawing.Point(593, 27)
        Me.LinkLabel3.Name = "LinkLabel3"
        Me.LinkLabel3.ResourceKeyForTooltip = Nothing
        Me.LinkLabel3.Size = New System.Drawing.Size(88, 13)
        Me.LinkLabel3.TabIndex = 37
        Me.LinkLabel3.TabStop = True
        Me.LinkLabel3.Tag = ""
        Me.LinkLabel3.Text = "Ir a Google Maps"
        Me.LinkLabel3.Visible = False
        '
        'LinkLabel2
        '
        Me.LinkLabel2.AutoSize = True
        Me.LinkLabel2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkLabel2.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.LinkLabel2.IsBlinking = False
        Me.LinkLabel2.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LinkLabel2.Location = New System.Drawing.Point(499, 27)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.ResourceKeyForTooltip = Nothing
        Me.LinkLabel2.Size = New System.Drawing.Size(88, 13)
        Me.LinkLabel2.TabIndex = 36
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Tag = ""
        Me.LinkLabel2.Text = "Ir a Google Maps"
        Me.LinkLabel2.Visible = False
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkLabel1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.LinkLabel1.IsBlinking = False
        Me.LinkLabel1.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LinkLabel1.Location = New System.Drawing.Point(405, 27)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.ResourceKeyForTooltip = Nothing
        Me.LinkLabel1.Size = New System.Drawing.Size(88, 13)
        Me.LinkLabel1.TabIndex = 35
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Tag = ""
        Me.LinkLabel1.Text = "Ir a Google Maps"
        Me.LinkLabel1.Visible = False
        '
        'btnValidarReferencia
        '
        Me.btnValidarReferencia.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnValidarReferencia.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnValidarReferencia.Location = New System.Drawing.Point(275, 23)
        Me.btnValidarReferencia.Name = "btnValidarReferencia"
        Me.btnValidarReferencia.ResourceKeyForBgImage = Nothing
        Me.btnValidarReferencia.ResourceKeyForTooltip = Nothing
        Me.btnValidarReferencia.Size = New System.Drawing.Size(122, 22)
        Me.btnValidarReferencia.TabIndex = 34
        Me.btnValidarReferencia.Text = "Validar y cargar datos"
        '
        'txtReferenciaCatastral
        '
        Me.txtReferenciaCatastral.AllowChangeColor = False
        Me.txtReferenciaCatastral.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtReferenciaCatastral.DecimalNumber = CType(0, Long)
        Me.txtReferenciaCatastral.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtReferenciaCatastral.Location = New System.Drawing.Point(103, 23)
        Me.txtReferenciaCatastral.MaxLength = 20
        Me.txtReferenciaCatastral.Name = "txtReferenciaCatastral"
        Me.txtReferenciaCatastral.NumberOfDecimalDigits = 2
        Me.txtReferenciaCatastral.ResourceKeyForTooltip = Nothing
        Me.txtReferenciaCatastral.Size = New System.Drawing.Size(164, 24)
        Me.txtReferenciaCatastral.StoreDecimalNumber = False
        Me.txtReferenciaCatastral.TabIndex = 33
        '
        'lbRreferenciaCatastral
        '
        Me.lbRreferenciaCatastral.AllowChangeColor = False
        Me.lbRreferenciaCatastral.BackColor = System.Drawing.SystemColors.Control
        Me.lbRreferenciaCatastral.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lbRreferenciaCatastral.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lbRreferenciaCatastral.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lbRreferenciaCatastral.Location = New System.Drawing.Point(11, 19)
        Me.lbRreferenciaCatastral.Multiline = True
        Me.lbRreferenciaCatastral.Name = "lbRreferenciaCatastral"
        Me.lbRreferenciaCatastral.ReadOnly = True
        Me.lbRreferenciaCatastral.ResourceKeyForTooltip = Nothing
        Me.lbRreferenciaCatastral.Size = New System.Drawing.Size(78, 35)
        Me.lbRreferenciaCatastral.TabIndex = 32
        Me.lbRreferenciaCatastral.TabStop = False
        Me.lbRreferenciaCatastral.Text = "Referencia Catastral"
        '
        'WinTextBoxPiso
        '
        Me.WinTextBoxPiso.AllowChangeColor = False
        Me.WinTextBoxPiso.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxPiso.DecimalNumber = CType(0, Long)
        Me.WinTextBoxPiso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxPiso.Location = New System.Drawing.Point(191, 96)
        Me.WinTextBoxPiso.MaxLength = 10
        Me.WinTextBoxPiso.Name = "WinTextBoxPiso"
        Me.WinTextBoxPiso.NumberOfDecimalDigits = 2
        Me.WinTextBoxPiso.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxPiso.Size = New System.Drawing.Size(88, 24)
        Me.WinTextBoxPiso.StoreDecimalNumber = False
        Me.WinTextBoxPiso.TabIndex = 3
        '
        'CheckBoxEnvios
        '
        Me.CheckBoxEnvios.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxEnvios.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxEnvios.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxEnvios.Location = New System.Drawing.Point(104, 160)
        Me.CheckBoxEnvios.Name = "CheckBoxEnvios"
        Me.CheckBoxEnvios.ResourceKeyForTooltip = Nothing
        Me.CheckBoxEnvios.Size = New System.Drawing.Size(352, 24)
        Me.CheckBoxEnvios.TabIndex = 31
        Me.CheckBoxEnvios.Text = "Utilizar para envíos"
        Me.CheckBoxEnvios.Visible = False
        '
        'WinLabelPiso
        '
        Me.WinLabelPiso.AllowChangeColor = False
        Me.WinLabelPiso.BackColor = System.Drawing.SystemColors.Control
        Me.WinLabelPiso.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelPiso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelPiso.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelPiso.Location = New System.Drawing.Point(153, 96)
        Me.WinLabelPiso.Multiline = True
        Me.WinLabelPiso.Name = "WinLabelPiso"
        Me.WinLabelPiso.ReadOnly = True
        Me.WinLabelPiso.ResourceKeyForTooltip = Nothing
        Me.WinLabelPiso.Size = New System.Drawing.Size(40, 20)
        Me.WinLabelPiso.TabIndex = 2
        Me.WinLabelPiso.TabStop = False
        Me.WinLabelPiso.Text = "PISO"
        '
        'WinLabelNumero
        '
        Me.WinLabelNumero.AllowChangeColor = False
        Me.WinLabelNumero.BackColor = System.Drawing.SystemColors.Control
        Me.WinLabelNumero.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNumero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelNumero.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelNumero.Location = New System.Drawing.Point(11, 96)
        Me.WinLabelNumero.Multiline = True
        Me.WinLabelNumero.Name = "WinLabelNumero"
        Me.WinLabelNumero.ReadOnly = True
        Me.WinLabelNumero.ResourceKeyForTooltip = Nothing
        Me.WinLabelNumero.Size = New System.Drawing.Size(64, 20)
        Me.WinLabelNumero.TabIndex = 1
        Me.WinLabelNumero.TabStop = False
        Me.WinLabelNumero.Text = "Numero"
        '
        'WinLabelPais
        '
        Me.WinLabelPais.AllowChangeColor = False
        Me.WinLabelPais.BackColor = System.Drawing.SystemColors.Control
        Me.WinLabelPais.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelPais.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelPais.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelPais.Location = New System.Drawing.Point(482, 160)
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
        Me.WinLabelRegion.BackColor = System.Drawing.SystemColors.Control
        Me.WinLabelRegion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelRegion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelRegion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelRegion.Location = New System.Drawing.Point(482, 128)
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
        Me.WinLabelTipoDomicilio.BackColor = System.Drawing.SystemColors.Control
        Me.WinLabelTipoDomicilio.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTipoDomicilio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelTipoDomicilio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelTipoDomicilio.Location = New System.Drawing.Point(8, 128)
        Me.WinLabelTipoDomicilio.Multiline = True
        Me.WinLabelTipoDomicilio.Name = "WinLabelTipoDomicilio"
        Me.WinLabelTipoDomicilio.ReadOnly = True
        Me.WinLabelTipoDomicilio.ResourceKeyForTooltip = Nothing
        Me.WinLabelTipoDomicilio.Size = New System.Drawing.Size(96, 20)
        Me.WinLabelTipoDomicilio.TabIndex = 4
        Me.WinLabelTipoDomicilio.TabStop = False
        Me.WinLabelTipoDomicilio.Text = "TIPODOMICILIO"
        '
        'WinLabelCodPostal
        '
        Me.WinLabelCodPostal.AllowChangeColor = False
        Me.WinLabelCodPostal.BackColor = System.Drawing.SystemColors.Control
        Me.WinLabelCodPostal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelCodPostal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelCodPostal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelCodPostal.Location = New System.Drawing.Point(287, 96)
        Me.WinLabelCodPostal.Multiline = True
        Me.WinLabelCodPostal.Name = "WinLabelCodPostal"
        Me.WinLabelCodPostal.ReadOnly = True
        Me.WinLabelCodPostal.ResourceKeyForTooltip = Nothing
        Me.WinLabelCodPostal.Size = New System.Drawing.Size(32, 20)
        Me.WinLabelCodPostal.TabIndex = 3
        Me.WinLabelCodPostal.TabStop = False
        Me.WinLabelCodPostal.Text = "CP."
        '
        'WinLabelMunicipio
        '
        Me.WinLabelMunicipio.AllowChangeColor = False
        Me.WinLabelMunicipio.BackColor = System.Drawing.SystemColors.Control
        Me.WinLabelMunicipio.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelMunicipio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelMunicipio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelMunicipio.Location = New System.Drawing.Point(482, 96)
        Me.WinLabelMunicipio.Multiline = True
        Me.WinLabelMunicipio.Name = "WinLabelMunicipio"
        Me.WinLabelMunicipio.ReadOnly = True
        Me.WinLabelMunicipio.ResourceKeyForTooltip = Nothing
        Me.WinLabelMunicipio.Size = New System.Drawing.Size(72, 20)
        Me.WinLabelMunicipio.TabIndex = 6
        Me.WinLabelMunicipio.TabStop = False
        Me.WinLabelMunicipio.Text = "MUNICIPIO"
        '
        'WinLabelProvincia
        '
        Me.WinLabelProvincia.AllowChangeColor = False
        Me.WinLabelProvincia.BackColor = System.Drawing.SystemColors.Control
        Me.WinLabelProvincia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelProvincia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelProvincia.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelProvincia.Location = New System.Drawing.Point(482, 64)
        Me.WinLabelProvincia.Multiline = True
        Me.WinLabelProvincia.Name = "WinLabelProvincia"
        Me.WinLabelProvincia.ReadOnly = True
        Me.WinLabelProvincia.ResourceKeyForTooltip = Nothing
        Me.WinLabelProvincia.Size = New System.Drawing.Size(72, 20)
        Me.WinLabelProvincia.TabIndex = 5
        Me.WinLabelProvincia.TabStop = False
        Me.WinLabelProvincia.Text = "PROVINCIA"
        '
        'WinLabelCalle
        '
        Me.WinLabelCalle.AllowChangeColor = False
        Me.WinLabelCalle.BackColor = System.Drawing.SystemColors.Control
        Me.WinLabelCalle.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelCalle.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelCalle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelCalle.Location = New System.Drawing.Point(11, 64)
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
        Me.WinTextBoxCodPostal.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxCodPostal.DecimalNumber = CType(0, Long)
        Me.WinTextBoxCodPostal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxCodPostal.Location = New System.Drawing.Point(319, 96)
        Me.WinTextBoxCodPostal.MaxLength = 10
        Me.WinTextBoxCodPostal.Name = "WinTextBoxCodPostal"
        Me.WinTextBoxCodPostal.NumberOfDecimalDigits = 2
        Me.WinTextBoxCodPostal.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxCodPostal.Size = New System.Drawing.Size(80, 24)
        Me.WinTextBoxCodPostal.StoreDecimalNumber = False
        Me.WinTextBoxCodPostal.TabIndex = 4
        '
        'WinTextBoxNumero
        '
        Me.WinTextBoxNumero.AllowChangeColor = False
        Me.WinTextBoxNumero.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxNumero.DecimalNumber = CType(0, Long)
        Me.WinTextBoxNumero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNumero.Location = New System.Drawing.Point(103, 96)
        Me.WinTextBoxNumero.MaxLength = 10
        Me.WinTextBoxNumero.Name = "WinTextBoxNumero"
        Me.WinTextBoxNumero.NumberOfDecimalDigits = 2
        Me.WinTextBoxNumero.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNumero.Size = New System.Drawing.Size(46, 24)
        Me.WinTextBoxNumero.StoreDecimalNumber = False
        Me.WinTextBoxNumero.TabIndex = 2
        '
        'WinTextBoxCalle
        '
        Me.WinTextBoxCalle.AllowChangeColor = False
        Me.WinTextBoxCalle.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxCalle.DecimalNumber = CType(0, Long)
        Me.WinTextBoxCalle.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxCalle.Location = New System.Drawing.Point(103, 64)
        Me.WinTextBoxCalle.MaxLength = 250
        Me.WinTextBoxCalle.Name = "WinTextBoxCalle"
        Me.WinTextBoxCalle.NumberOfDecimalDigits = 2
        Me.WinTextBoxCalle.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxCalle.Size = New System.Drawing.Size(361, 24)
        Me.WinTextBoxCalle.StoreDecimalNumber = False
        Me.WinTextBoxCalle.TabIndex = 0
        '
        'WinComboProvincia
        '
        Me.WinComboProvincia.AllowChangeColor = False
        Me.WinComboProvincia.AutoComplete = True
        Me.WinComboProvincia.CurrentEditionMode = Gui.EditionModes.None
        Me.WinComboProvincia.DisplayMember = Nothing
        Me.WinComboProvincia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboProvincia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboProvincia.Location = New System.Drawing.Point(554, 64)
        Me.WinComboProvincia.Name = "WinComboProvincia"
        Me.WinComboProvincia.ResourceKeyForTooltip = Nothing
        Me.WinComboProvincia.Size = New System.Drawing.Size(176, 24)
        Me.WinComboProvincia.TabIndex = 6
        Me.WinComboProvincia.TextoPrimerElemento = ""
        Me.WinComboProvincia.ValueMember = Nothing
        '
        'WinComboTipoDomicilio
        '
        Me.WinComboTipoDomicilio.AllowChangeColor = False
        Me.WinComboTipoDomicilio.AutoComplete = False
        Me.WinComboTipoDomicilio.CurrentEditionMode = Gui.EditionModes.None
        Me.WinComboTipoDomicilio.DisplayMember = Nothing
        Me.WinComboTipoDomicilio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboTipoDomicilio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboTipoDomicilio.Location = New System.Drawing.Point(104, 128)
        Me.WinComboTipoDomicilio.Name = "WinComboTipoDomicilio"
        Me.WinComboTipoDomicilio.ResourceKeyForTooltip = Nothing
        Me.WinComboTipoDomicilio.Size = New System.Drawing.Size(216, 24)
        Me.WinComboTipoDomicilio.TabIndex = 5
        Me.WinComboTipoDomicilio.TextoPrimerElemento = ""
        Me.WinComboTipoDomicilio.ValueMember = Nothing
        '
        'WinComboRegion
        '
        Me.WinComboRegion.AllowChangeColor = False
        Me.WinComboRegion.AutoComplete = False
        Me.WinComboRegion.CurrentEditionMode = Gui.EditionModes.None
        Me.WinComboRegion.DisplayMember = Nothing
        Me.WinComboRegion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboRegion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboRegion.Location = New System.Drawing.Point(554, 128)
        Me.WinComboRegion.Name = "WinComboRegion"
        Me.WinComboRegion.ResourceKeyForTooltip = Nothing
        Me.WinComboRegion.Size = New System.Drawing.Size(176, 24)
        Me.WinComboRegion.TabIndex = 8
        Me.WinComboRegion.TextoPrimerElemento = ""
        Me.WinComboRegion.ValueMember = Nothing
        '
        'WinComboPais
        '
        Me.WinComboPais.AllowChangeColor = False
        Me.WinComboPais.AutoComplete = False
        Me.WinComboPais.CurrentEditionMode = Gui.EditionModes.None
        Me.WinComboPais.DisplayMember = Nothing
        Me.WinComboPais.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboPais.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboPais.Location = New System.Drawing.Point(554, 160)
        Me.WinComboPais.Name = "WinComboPais"
        Me.WinComboPais.ResourceKeyForTooltip = Nothing
        Me.WinComboPais.Size = New System.Drawing.Size(176, 24)
        Me.WinComboPais.TabIndex = 9
        Me.WinComboPais.TextoPrimerElemento = ""
        Me.WinComboPais.ValueMember = Nothing
        '
        'WinComboMunicipio
        '
        Me.WinComboMunicipio.AllowChangeColor = False
        Me.WinComboMunicipio.AutoComplete = True
        Me.WinComboMunicipio.CurrentEditionMode = Gui.EditionModes.None
        Me.WinComboMunicipio.DisplayMember = Nothing
        Me.WinComboMunicipio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboMunicipio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboMunicipio.Location = New System.Drawing.Point(554, 96)
        Me.WinComboMunicipio.Name = "WinComboMunicipio"
        Me.WinComboMunicipio.ResourceKeyForTooltip = Nothing
        Me.WinComboMunicipio.Size = New System.Drawing.Size(256, 24)
        Me.WinComboMunicipio.TabIndex = 7
        Me.WinComboMunicipio.TextoPrimerElemento = ""
        Me.WinComboMunicipio.ValueMember = Nothing
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonAceptar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(651, 120)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(150, 40)
        Me.WinRoundPanel1.TabIndex = 10
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(79, 8)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(64, 24)
        Me.WinButtonCancelar.TabIndex = 12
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
        Me.WinButtonAceptar.Size = New System.Drawing.Size(65, 24)
        Me.WinButtonAceptar.TabIndex = 11
        Me.WinButtonAceptar.Text = "ACEPTAR"
        '
        'WinRbtVigentes
        '
        Me.WinRbtVigentes.Checked = True
        Me.WinRbtVigentes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinRbtVigentes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRbtVigentes.Location = New System.Drawing.Point(408, 120)
        Me.WinRbtVigentes.Name = "WinRbtVigentes"
        Me.WinRbtVigentes.ResourceKeyForTooltip = Nothing
        Me.WinRbtVigentes.Size = New System.Drawing.Size(83, 22)
        Me.WinRbtVigentes.TabIndex = 18
        Me.WinRbtVigentes.TabStop = True
        Me.WinRbtVigentes.Text = "Vigentes"
        '
        'WinRbtEliminados
        '
        Me.WinRbtEliminados.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinRbtEliminados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRbtEliminados.Location = New System.Drawing.Point(504, 120)
        Me.WinRbtEliminados.Name = "WinRbtEliminados"
        Me.WinRbtEliminados.ResourceKeyForTooltip = Nothing
        Me.WinRbtEliminados.Size = New System.Drawing.Size(95, 22)
        Me.WinRbtEliminados.TabIndex = 19
        Me.WinRbtEliminados.Text = "Eliminados"
        '
        'btnEliminar
        '
        Me.btnEliminar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnEliminar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnEliminar.Location = New System.Drawing.Point(200, 120)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.ResourceKeyForBgImage = Nothing
        Me.btnEliminar.ResourceKeyForTooltip = Nothing
        Me.btnEliminar.Size = New System.Drawing.Size(75, 22)
        Me.btnEliminar.TabIndex = 16
        Me.btnEliminar.Text = "Eliminar"
        '
        'btnEditar
        '
        Me.btnEditar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnEditar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnEditar.Location = New System.Drawing.Point(104, 120)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.ResourceKeyForBgImage = Nothing
        Me.btnEditar.ResourceKeyForTooltip = Nothing
        Me.btnEditar.Size = New System.Drawing.Size(75, 22)
        Me.btnEditar.TabIndex = 15
        Me.btnEditar.Text = "Editar"
        '
        'btnNuevo
        '
        Me.btnNuevo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnNuevo.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnNuevo.Location = New System.Drawing.Point(8, 120)
        Me.btnNuevo.Name = "btnNuevo"
        Me.btnNuevo.ResourceKeyForBgImage = Nothing
        Me.btnNuevo.ResourceKeyForTooltip = Nothing
        Me.btnNuevo.Size = New System.Drawing.Size(75, 22)
        Me.btnNuevo.TabIndex = 14
        Me.btnNuevo.Text = "Nuevo"
        '
        'btnRestaurar
        '
        Me.btnRestaurar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRestaurar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnRestaurar.Location = New System.Drawing.Point(296, 120)
        Me.btnRestaurar.Name = "btnRestaurar"
        Me.btnRestaurar.ResourceKeyForBgImage = Nothing
        Me.btnRestaurar.ResourceKeyForTooltip = Nothing
        Me.btnRestaurar.Size = New System.Drawing.Size(75, 22)
        Me.btnRestaurar.TabIndex = 17
        Me.btnRestaurar.Text = "Restaurar"
        '
        'WinListViewDomicilios
        '
        Me.WinListViewDomicilios.AllowColumnReorder = True
        Me.WinListViewDomicilios.BackColor = System.Drawing.Color.White
        Me.WinListViewDomicilios.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinListViewDomicilios.FullRowSelect = True
        Me.WinListViewDomicilios.Location = New System.Drawing.Point(8, 16)
        Me.WinListViewDomicilios.Name = "WinListViewDomicilios"
        Me.WinListViewDomicilios.ResourceKeyForToolTip = Nothing
        Me.WinListViewDomicilios.ShowHandCursor = False
        Me.WinListViewDomicilios.Size = New System.Drawing.Size(822, 96)
        Me.WinListViewDomicilios.TabIndex = 1
        Me.WinListViewDomicilios.UseCompatibleStateImageBehavior = False
        Me.WinListViewDomicilios.View = System.Windows.Forms.View.Details
        '
        'FormDirecciones
        '
        Me.AcceptButton = Me.btnEditar
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(837, 368)
        Me.Controls.Add(Me.btnRestaurar)
        Me.Controls.Add(Me.btnNuevo)
        Me.Controls.Add(Me.btnEditar)
        Me.Controls.Add(Me.btnEliminar)
        Me.Controls.Add(Me.WinRbtEliminados)
        Me.Controls.Add(Me.WinRbtVigentes)
        Me.Controls.Add(Me.WinGroupDirecciones)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.WinListViewDomicilios)
        ' The form's .resx is not among the sources: without it the form keeps the default icon.
        Try
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDirecciones"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Controls.SetChildIndex(Me.WinListViewDomicilios, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.WinGroupDirecciones, 0)
        Me.Controls.SetChildIndex(Me.WinRbtVigentes, 0)
        Me.Controls.SetChildIndex(Me.WinRbtEliminados, 0)
        Me.Controls.SetChildIndex(Me.btnEliminar, 0)
        Me.Controls.SetChildIndex(Me.btnEditar, 0)
        Me.Controls.SetChildIndex(Me.btnNuevo, 0)
        Me.Controls.SetChildIndex(Me.btnRestaurar, 0)
        CType(Me.GridDirecciones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WinGroupDirecciones.ResumeLayout(False)
        Me.WinGroupDirecciones.PerformLayout()
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
