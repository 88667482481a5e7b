<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wizardbaremacion3
    Inherits Gui.Forms.WinUserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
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

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridBaseStyle1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Me.labelDocumentosModificar = New Gui.Forms.WinLabel()
        Me.GridPresupuestosAnteriores = New Gui.Forms.WinDataGrid()
        Me.labelDocumentoCodigo = New Gui.Forms.WinLabel()
        Me.textboxDocumentoCodigo = New Gui.Forms.WinTextBox()
        CType(Me.GridPresupuestosAnteriores, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        Me.labelDocumentosModificar.TabIndex = 9
        Me.labelDocumentosModificar.TabStop = False
        Me.labelDocumentosModificar.Text = "Documentos para modificar"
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
        Me.GridPresupuestosAnteriores.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridPresupuestosAnteriores.ShowHandCursor = False
        Me.GridPresupuestosAnteriores.ShowPopUpForText = False
        Me.GridPresupuestosAnteriores.Size = New System.Drawing.Size(560, 120)
        Me.GridPresupuestosAnteriores.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridPresupuestosAnteriores.TabIndex = 214
        GridBaseStyle1.CheckBoxOptions.CheckedValue = "1"
        GridBaseStyle1.CheckBoxOptions.UncheckedValue = "0"
        GridBaseStyle1.Font.Bold = False
        GridBaseStyle1.Font.Facename = "Tahoma"
        GridBaseStyle1.Font.Italic = False
        GridBaseStyle1.Font.Size = 10.0!
        GridBaseStyle1.Font.Strikeout = False
        GridBaseStyle1.Font.Underline = False
        GridBaseStyle1.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer)))
        Me.GridPresupuestosAnteriores.TableStyle = GridBaseStyle1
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
        Me.labelDocumentoCodigo.TabIndex = 221
        Me.labelDocumentoCodigo.TabStop = False
        Me.labelDocumentoCodigo.Text = "Documento:"
        '
        'textboxDocumentoCodigo
        '
        Me.textboxDocumentoCodigo.AllowChangeColor = False
        Me.textboxDocumentoCodigo.CurrentEditionMode = Gui.EditionModes.None
        Me.textboxDocumentoCodigo.DecimalNumber = 0.0R
        Me.textboxDocumentoCodigo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxDocumentoCodigo.Location = New System.Drawing.Point(96, 16)
        Me.textboxDocumentoCodigo.Name = "textboxDocumentoCodigo"
        Me.textboxDocumentoCodigo.NumberOfDecimalDigits = 2
        Me.textboxDocumentoCodigo.ResourceKeyForTooltip = Nothing
        Me.textboxDocumentoCodigo.Size = New System.Drawing.Size(96, 24)
        Me.textboxDocumentoCodigo.StoreDecimalNumber = False
        Me.textboxDocumentoCodigo.TabIndex = 220
        Me.textboxDocumentoCodigo.Text = ""
        '
        'wizardbaremacion3
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Controls.Add(Me.labelDocumentoCodigo)
        Me.Controls.Add(Me.textboxDocumentoCodigo)
        Me.Controls.Add(Me.GridPresupuestosAnteriores)
        Me.Controls.Add(Me.labelDocumentosModificar)
        Me.Name = "wizardbaremacion3"
        Me.Size = New System.Drawing.Size(600, 240)
        CType(Me.GridPresupuestosAnteriores, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GridPresupuestosAnteriores As Gui.Forms.WinDataGrid
    Friend WithEvents textboxDocumentoCodigo As Gui.Forms.WinTextBox
    Friend WithEvents labelDocumentoCodigo As Gui.Forms.WinLabel
    Friend WithEvents labelDocumentosModificar As Gui.Forms.WinLabel

End Class
