Partial Class FormRepartoVD
    Inherits Gui.Forms.WinForm

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents panelBotones As PanelRedondo
    Public WithEvents buttonCancelar As Gui.Forms.WinButton
    Public WithEvents buttonGuardar As Gui.Forms.WinButton
    Public WithEvents GridRepartoVD As Gui.Forms.WinDataGrid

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
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Me.panelBotones = New SolteVan.EvlaRex.PanelRedondo()
        Me.buttonCancelar = New Gui.Forms.WinButton()
        Me.buttonGuardar = New Gui.Forms.WinButton()
        Me.GridRepartoVD = New Gui.Forms.WinDataGrid()
        Me.panelBotones.SuspendLayout()
        CType(Me.GridRepartoVD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panelBotones
        '
        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Controls.Add(Me.buttonGuardar)
        Me.panelBotones.Enabled = False
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(560, 296)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(170, 40)
        Me.panelBotones.TabIndex = 6
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(88, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(75, 24)
        Me.buttonCancelar.TabIndex = 1
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonGuardar
        '
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(8, 8)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(75, 24)
        Me.buttonGuardar.TabIndex = 0
        Me.buttonGuardar.Text = "Guardar"
        '
        'GridRepartoVD
        '
        Me.GridRepartoVD.AllowDragSelectedCols = True
        Me.GridRepartoVD.AllowResizeToFit = False
        Me.GridRepartoVD.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridRepartoVD.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridRepartoVD.EnableAddNew = False
        Me.GridRepartoVD.EnableEdit = False
        Me.GridRepartoVD.EnableRemove = False
        Me.GridRepartoVD.ExtendedTextColumns = Nothing
        Me.GridRepartoVD.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridRepartoVD.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridRepartoVD.Location = New System.Drawing.Point(8, 16)
        Me.GridRepartoVD.Name = "GridRepartoVD"
        Me.GridRepartoVD.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridRepartoVD.ResourceKeyForTooltip = Nothing
        Me.GridRepartoVD.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.SolidAndHollow
        Me.GridRepartoVD.ShowHandCursor = False
        Me.GridRepartoVD.ShowPopUpForText = False
        Me.GridRepartoVD.Size = New System.Drawing.Size(736, 272)
        Me.GridRepartoVD.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridRepartoVD.TabIndex = 7
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridRepartoVD.TableStyle = GridStyleInfo1
        Me.GridRepartoVD.ThemesEnabled = True
        '
        'FormRepartoVD
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1192, 518)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.GridRepartoVD)
        Me.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Name = "FormRepartoVD"
        Me.Text = "FormRepartoVD"
        Me.Controls.SetChildIndex(Me.GridRepartoVD, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.panelBotones.ResumeLayout(False)
        CType(Me.GridRepartoVD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
