Partial Class FormAnticipos
    Inherits Gui.Forms.WinForm


    'Dispose para limpiar recursos utilizados.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents textBoxNumMinuta As Gui.Forms.WinTextBox
    Friend WithEvents panelBotones As PanelRedondo
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonGuardar As Gui.Forms.WinButton
    Friend WithEvents GridAnticipos As Gui.Forms.WinDataGrid
    Friend WithEvents labelNumMinuta As Gui.Forms.WinLabel

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridAnticipos = New Gui.Forms.WinDataGrid
        Me.textBoxNumMinuta = New Gui.Forms.WinTextBox
        Me.labelNumMinuta = New Gui.Forms.WinLabel
        Me.panelBotones = New PanelRedondo
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonGuardar = New Gui.Forms.WinButton
        CType(Me.GridAnticipos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridAnticipos
        '
        Me.GridAnticipos.AllowDragSelectedCols = True
        Me.GridAnticipos.AllowResizeToFit = False
        Me.GridAnticipos.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridAnticipos.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridAnticipos.ExtendedTextColumns = Nothing
        Me.GridAnticipos.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridAnticipos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridAnticipos.Location = New System.Drawing.Point(24, 48)
        Me.GridAnticipos.Name = "GridAnticipos"
        Me.GridAnticipos.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridAnticipos.ResourceKeyForTooltip = Nothing
        Me.GridAnticipos.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.VisibleAlways
        Me.GridAnticipos.ShowHandCursor = False
        Me.GridAnticipos.ShowPopUpForText = False
        Me.GridAnticipos.Size = New System.Drawing.Size(288, 128)
        Me.GridAnticipos.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridAnticipos.TabIndex = 266
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridAnticipos.TableStyle = GridStyleInfo1
        Me.GridAnticipos.ThemesEnabled = True
        '
        'textBoxNumMinuta
        '
        Me.textBoxNumMinuta.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textBoxNumMinuta.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxNumMinuta.DecimalNumber = 0
        Me.textBoxNumMinuta.Enabled = False
        Me.textBoxNumMinuta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxNumMinuta.Location = New System.Drawing.Point(88, 16)
        Me.textBoxNumMinuta.Name = "textBoxNumMinuta"
        Me.textBoxNumMinuta.NumberOfDecimalDigits = 2
        Me.textBoxNumMinuta.ResourceKeyForTooltip = Nothing
        Me.textBoxNumMinuta.Size = New System.Drawing.Size(88, 24)
        Me.textBoxNumMinuta.StoreDecimalNumber = False
        Me.textBoxNumMinuta.TabIndex = 267
        Me.textBoxNumMinuta.Text = ""
        '
        'labelNumMinuta
        '
        Me.labelNumMinuta.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelNumMinuta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNumMinuta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelNumMinuta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelNumMinuta.Location = New System.Drawing.Point(32, 16)
        Me.labelNumMinuta.Multiline = True
        Me.labelNumMinuta.Name = "labelNumMinuta"
        Me.labelNumMinuta.ReadOnly = True
        Me.labelNumMinuta.ResourceKeyForTooltip = Nothing
        Me.labelNumMinuta.Size = New System.Drawing.Size(56, 24)
        Me.labelNumMinuta.TabIndex = 268
        Me.labelNumMinuta.TabStop = False
        Me.labelNumMinuta.Text = "Minuta:"
        '
        'panelBotones
        '
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Controls.Add(Me.buttonGuardar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(136, 184)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(168, 35)
        Me.panelBotones.TabIndex = 269
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(88, 7)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(73, 24)
        Me.buttonCancelar.TabIndex = 1
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonGuardar
        '
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(7, 7)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(73, 24)
        Me.buttonGuardar.TabIndex = 0
        Me.buttonGuardar.Text = "Guardar"
        '
        'FormAnticipos
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(346, 230)
        Me.Controls.Add(Me.textBoxNumMinuta)
        Me.Controls.Add(Me.labelNumMinuta)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.GridAnticipos)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAnticipos"
        Me.Text = "FormAnticipos"
        Me.Controls.SetChildIndex(Me.GridAnticipos, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.labelNumMinuta, 0)
        Me.Controls.SetChildIndex(Me.textBoxNumMinuta, 0)
        CType(Me.GridAnticipos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
