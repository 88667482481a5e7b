Partial Class wizardbaremacion2
    Inherits Gui.Forms.WinUserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents radioSuperficiesAnteriores As Gui.Forms.WinRadioButton
    Friend WithEvents radioSuperficiesActuales As Gui.Forms.WinRadioButton
    Friend WithEvents GridPresupuestosAnteriores As Gui.Forms.WinDataGrid
    Friend WithEvents labelDocumentoCodigo As Gui.Forms.WinLabel
    Friend WithEvents textboxDocumentoCodigo As Gui.Forms.WinTextBox
    Friend WithEvents LabelPmbActual As Gui.Forms.WinLabel
    Friend WithEvents textboxPmbActual As Gui.Forms.WinTextBox
    Friend WithEvents labelDocumentosModificar As Gui.Forms.WinLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.radioSuperficiesAnteriores = New Gui.Forms.WinRadioButton
        Me.radioSuperficiesActuales = New Gui.Forms.WinRadioButton
        Me.GridPresupuestosAnteriores = New Gui.Forms.WinDataGrid
        Me.labelDocumentoCodigo = New Gui.Forms.WinLabel
        Me.textboxDocumentoCodigo = New Gui.Forms.WinTextBox
        Me.LabelPmbActual = New Gui.Forms.WinLabel
        Me.textboxPmbActual = New Gui.Forms.WinTextBox
        Me.labelDocumentosModificar = New Gui.Forms.WinLabel
        CType(Me.GridPresupuestosAnteriores, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'radioSuperficiesAnteriores
        '
        Me.radioSuperficiesAnteriores.Checked = True
        Me.radioSuperficiesAnteriores.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioSuperficiesAnteriores.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioSuperficiesAnteriores.Location = New System.Drawing.Point(32, 248)
        Me.radioSuperficiesAnteriores.Name = "radioSuperficiesAnteriores"
        Me.radioSuperficiesAnteriores.ResourceKeyForTooltip = Nothing
        Me.radioSuperficiesAnteriores.Size = New System.Drawing.Size(248, 24)
        Me.radioSuperficiesAnteriores.TabIndex = 221
        Me.radioSuperficiesAnteriores.TabStop = True
        Me.radioSuperficiesAnteriores.Text = "Superficies documentos anteriores"
        Me.radioSuperficiesAnteriores.Visible = False
        '
        'radioSuperficiesActuales
        '
        Me.radioSuperficiesActuales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioSuperficiesActuales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioSuperficiesActuales.Location = New System.Drawing.Point(32, 224)
        Me.radioSuperficiesActuales.Name = "radioSuperficiesActuales"
        Me.radioSuperficiesActuales.ResourceKeyForTooltip = Nothing
        Me.radioSuperficiesActuales.Size = New System.Drawing.Size(248, 24)
        Me.radioSuperficiesActuales.TabIndex = 7
        Me.radioSuperficiesActuales.Text = "Superficies grabadas en documento"
        Me.radioSuperficiesActuales.Visible = False
        '
        'GridPresupuestosAnteriores
        '
        Me.GridPresupuestosAnteriores.AllowDragSelectedCols = True
        Me.GridPresupuestosAnteriores.AllowResizeToFit = False
        Me.GridPresupuestosAnteriores.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridPresupuestosAnteriores.BackColor = System.Drawing.Color.White
        Me.GridPresupuestosAnteriores.ExtendedTextColumns = Nothing
        Me.GridPresupuestosAnteriores.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GridPresupuestosAnteriores.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridPresupuestosAnteriores.Location = New System.Drawing.Point(24, 80)
        Me.GridPresupuestosAnteriores.Name = "GridPresupuestosAnteriores"
        Me.GridPresupuestosAnteriores.Properties.BackgroundColor = System.Drawing.Color.White
        Me.GridPresupuestosAnteriores.ResourceKeyForTooltip = Nothing
        Me.GridPresupuestosAnteriores.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GridPresupuestosAnteriores.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridPresupuestosAnteriores.ShowHandCursor = False
        Me.GridPresupuestosAnteriores.ShowPopUpForText = False
        Me.GridPresupuestosAnteriores.Size = New System.Drawing.Size(688, 120)
        Me.GridPresupuestosAnteriores.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridPresupuestosAnteriores.TabIndex = 213
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 10.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        GridStyleInfo1.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer)))
        Me.GridPresupuestosAnteriores.TableStyle = GridStyleInfo1
        Me.GridPresupuestosAnteriores.ThemesEnabled = True
        '
        'labelDocumentoCodigo
        '
        Me.labelDocumentoCodigo.AllowChangeColor = False
        Me.labelDocumentoCodigo.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelDocumentoCodigo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDocumentoCodigo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDocumentoCodigo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDocumentoCodigo.Location = New System.Drawing.Point(16, 16)
        Me.labelDocumentoCodigo.Multiline = True
        Me.labelDocumentoCodigo.Name = "labelDocumentoCodigo"
        Me.labelDocumentoCodigo.ReadOnly = True
        Me.labelDocumentoCodigo.ResourceKeyForTooltip = Nothing
        Me.labelDocumentoCodigo.Size = New System.Drawing.Size(80, 24)
        Me.labelDocumentoCodigo.TabIndex = 219
        Me.labelDocumentoCodigo.TabStop = False
        Me.labelDocumentoCodigo.Text = "Documento:"
        '
        'textboxDocumentoCodigo
        '
        Me.textboxDocumentoCodigo.AllowChangeColor = False
        Me.textboxDocumentoCodigo.CurrentEditionMode = Gui.EditionModes.None
        Me.textboxDocumentoCodigo.DecimalNumber = 0
        Me.textboxDocumentoCodigo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxDocumentoCodigo.Location = New System.Drawing.Point(96, 16)
        Me.textboxDocumentoCodigo.Name = "textboxDocumentoCodigo"
        Me.textboxDocumentoCodigo.NumberOfDecimalDigits = 2
        Me.textboxDocumentoCodigo.ResourceKeyForTooltip = Nothing
        Me.textboxDocumentoCodigo.Size = New System.Drawing.Size(96, 24)
        Me.textboxDocumentoCodigo.StoreDecimalNumber = False
        Me.textboxDocumentoCodigo.TabIndex = 218
        Me.textboxDocumentoCodigo.Text = ""
        '
        'LabelPmbActual
        '
        Me.LabelPmbActual.AllowChangeColor = False
        Me.LabelPmbActual.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelPmbActual.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelPmbActual.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelPmbActual.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelPmbActual.Location = New System.Drawing.Point(432, 232)
        Me.LabelPmbActual.Multiline = True
        Me.LabelPmbActual.Name = "LabelPmbActual"
        Me.LabelPmbActual.ReadOnly = True
        Me.LabelPmbActual.ResourceKeyForTooltip = Nothing
        Me.LabelPmbActual.Size = New System.Drawing.Size(112, 24)
        Me.LabelPmbActual.TabIndex = 225
        Me.LabelPmbActual.TabStop = False
        Me.LabelPmbActual.Text = "Pmb Actualizado:"
        '
        'textboxPmbActual
        '
        Me.textboxPmbActual.AllowChangeColor = False
        Me.textboxPmbActual.CurrentEditionMode = Gui.EditionModes.None
        Me.textboxPmbActual.DecimalNumber = 0
        Me.textboxPmbActual.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxPmbActual.Location = New System.Drawing.Point(544, 232)
        Me.textboxPmbActual.Name = "textboxPmbActual"
        Me.textboxPmbActual.NumberOfDecimalDigits = 2
        Me.textboxPmbActual.ResourceKeyForTooltip = Nothing
        Me.textboxPmbActual.Size = New System.Drawing.Size(104, 24)
        Me.textboxPmbActual.StoreDecimalNumber = False
        Me.textboxPmbActual.TabIndex = 224
        Me.textboxPmbActual.Text = ""
        '
        'labelDocumentosModificar
        '
        Me.labelDocumentosModificar.AllowChangeColor = False
        Me.labelDocumentosModificar.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelDocumentosModificar.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDocumentosModificar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDocumentosModificar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDocumentosModificar.Location = New System.Drawing.Point(24, 56)
        Me.labelDocumentosModificar.Multiline = True
        Me.labelDocumentosModificar.Name = "labelDocumentosModificar"
        Me.labelDocumentosModificar.ReadOnly = True
        Me.labelDocumentosModificar.ResourceKeyForTooltip = Nothing
        Me.labelDocumentosModificar.Size = New System.Drawing.Size(336, 24)
        Me.labelDocumentosModificar.TabIndex = 226
        Me.labelDocumentosModificar.TabStop = False
        Me.labelDocumentosModificar.Text = "Documentos para modificar"
        '
        'wizardbaremacion2
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Controls.Add(Me.labelDocumentosModificar)
        Me.Controls.Add(Me.LabelPmbActual)
        Me.Controls.Add(Me.textboxPmbActual)
        Me.Controls.Add(Me.labelDocumentoCodigo)
        Me.Controls.Add(Me.textboxDocumentoCodigo)
        Me.Controls.Add(Me.GridPresupuestosAnteriores)
        Me.Controls.Add(Me.radioSuperficiesAnteriores)
        Me.Controls.Add(Me.radioSuperficiesActuales)
        Me.Name = "wizardbaremacion2"
        Me.Size = New System.Drawing.Size(752, 296)
        CType(Me.GridPresupuestosAnteriores, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
