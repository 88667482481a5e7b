Partial Class FormDocumentosFases
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Me.gridfases = New Gui.Forms.WinDataGrid()
        Me.groupFasesGrupos = New Gui.Forms.WinGroupBox()
        Me.buttonAnadir = New Gui.Forms.WinButton()
        Me.comboFases = New Gui.Forms.WinComboBox()
        Me.radioGrupos = New Gui.Forms.WinRadioButton()
        Me.radioFases = New Gui.Forms.WinRadioButton()
        Me.WinRoundPanel1 = New PanelRedondo()
        Me.buttonCancelar = New Gui.Forms.WinButton()
        Me.buttonEliminar = New Gui.Forms.WinButton()
        Me.buttonGuardar = New Gui.Forms.WinButton()
        CType(Me.gridfases, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupFasesGrupos.SuspendLayout()
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'gridfases
        '
        Me.gridfases.AllowDragSelectedCols = True
        Me.gridfases.AllowResizeToFit = False
        Me.gridfases.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.gridfases.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridfases.ExtendedTextColumns = CType(Nothing, Boolean())
        Me.gridfases.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.gridfases.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridfases.Location = New System.Drawing.Point(24, 80)
        Me.gridfases.Name = "gridfases"
        Me.gridfases.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridfases.ResourceKeyForTooltip = Nothing
        Me.gridfases.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.gridfases.ShowHandCursor = False
        Me.gridfases.ShowPopUpForText = False
        Me.gridfases.Size = New System.Drawing.Size(551, 136)
        Me.gridfases.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.gridfases.TabIndex = 4
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 10.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.gridfases.TableStyle = GridStyleInfo1
        Me.gridfases.ThemesEnabled = True
        '
        'groupFasesGrupos
        '
        Me.groupFasesGrupos.Controls.Add(Me.buttonAnadir)
        Me.groupFasesGrupos.Controls.Add(Me.comboFases)
        Me.groupFasesGrupos.Controls.Add(Me.radioGrupos)
        Me.groupFasesGrupos.Controls.Add(Me.radioFases)
        Me.groupFasesGrupos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupFasesGrupos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupFasesGrupos.Location = New System.Drawing.Point(24, 16)
        Me.groupFasesGrupos.Name = "groupFasesGrupos"
        Me.groupFasesGrupos.Size = New System.Drawing.Size(551, 56)
        Me.groupFasesGrupos.TabIndex = 9
        Me.groupFasesGrupos.TabStop = False
        Me.groupFasesGrupos.text = "Añadir Fases, Grupos"
        '
        'buttonAnadir
        '
        Me.buttonAnadir.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAnadir.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAnadir.Location = New System.Drawing.Point(455, 24)
        Me.buttonAnadir.Name = "buttonAnadir"
        Me.buttonAnadir.ResourceKeyForBgImage = Nothing
        Me.buttonAnadir.ResourceKeyForTooltip = Nothing
        Me.buttonAnadir.Size = New System.Drawing.Size(88, 24)
        Me.buttonAnadir.TabIndex = 3
        Me.buttonAnadir.Text = "Añadir"
        '
        'comboFases
        '
        Me.comboFases.AutoComplete = False
        Me.comboFases.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.comboFases.CurrentEditionMode = Gui.EditionModes.None
        Me.comboFases.DisplayMember = Nothing
        Me.comboFases.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboFases.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboFases.Location = New System.Drawing.Point(176, 24)
        Me.comboFases.Name = "comboFases"
        Me.comboFases.ResourceKeyForTooltip = Nothing
        Me.comboFases.Size = New System.Drawing.Size(274, 24)
        Me.comboFases.TabIndex = 2
        Me.comboFases.ValueMember = Nothing
        '
        'radioGrupos
        '
        Me.radioGrupos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioGrupos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioGrupos.Location = New System.Drawing.Point(88, 24)
        Me.radioGrupos.Name = "radioGrupos"
        Me.radioGrupos.ResourceKeyForTooltip = Nothing
        Me.radioGrupos.Size = New System.Drawing.Size(72, 24)
        Me.radioGrupos.TabIndex = 1
        Me.radioGrupos.TabStop = True
        Me.radioGrupos.Text = "Grupos"
        '
        'radioFases
        '
        Me.radioFases.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioFases.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioFases.Location = New System.Drawing.Point(16, 24)
        Me.radioFases.Name = "radioFases"
        Me.radioFases.ResourceKeyForTooltip = Nothing
        Me.radioFases.Size = New System.Drawing.Size(56, 24)
        Me.radioFases.TabIndex = 0
        Me.radioFases.TabStop = True
        Me.radioFases.Text = "Fases"
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.buttonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.buttonEliminar)
        Me.WinRoundPanel1.Controls.Add(Me.buttonGuardar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(340, 224)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(210, 40)
        Me.WinRoundPanel1.TabIndex = 8
        '
        'buttonCancelar
        '
        Me.buttonCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(110, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(90, 24)
        Me.buttonCancelar.TabIndex = 7
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonEliminar
        '
        Me.buttonEliminar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonEliminar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonEliminar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonEliminar.Location = New System.Drawing.Point(-90, 8)
        Me.buttonEliminar.Name = "buttonEliminar"
        Me.buttonEliminar.ResourceKeyForBgImage = Nothing
        Me.buttonEliminar.ResourceKeyForTooltip = Nothing
        Me.buttonEliminar.Size = New System.Drawing.Size(95, 24)
        Me.buttonEliminar.TabIndex = 5
        Me.buttonEliminar.Text = "Borrar"
        Me.buttonEliminar.Visible = False
        '
        'buttonGuardar
        '
        Me.buttonGuardar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(10, 8)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(95, 24)
        Me.buttonGuardar.TabIndex = 6
        Me.buttonGuardar.Text = "Salvar Cambios"
        '
        'FormDocumentosFases
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(604, 270)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.groupFasesGrupos)
        Me.Controls.Add(Me.gridfases)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDocumentosFases"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Fases del Documento"
        Me.Controls.SetChildIndex(Me.gridfases, 0)
        Me.Controls.SetChildIndex(Me.groupFasesGrupos, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        CType(Me.gridfases, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupFasesGrupos.ResumeLayout(False)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gridfases As Gui.Forms.WinDataGrid
    Friend WithEvents radioGrupos As Gui.Forms.WinRadioButton
    Friend WithEvents radioFases As Gui.Forms.WinRadioButton
    Friend WithEvents comboFases As Gui.Forms.WinComboBox
    Friend WithEvents buttonAnadir As Gui.Forms.WinButton
    Friend WithEvents groupFasesGrupos As Gui.Forms.WinGroupBox
    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonEliminar As Gui.Forms.WinButton
    Friend WithEvents buttonGuardar As Gui.Forms.WinButton
End Class
