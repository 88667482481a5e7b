<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormGestionCertificados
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
    Friend WithEvents LabelColegiado As Gui.Forms.WinLabel
    Friend WithEvents textboxColegiado As Gui.Forms.WinTextBox
    Friend WithEvents WinDataGridCertificados As Gui.Forms.WinDataGrid
    Friend WithEvents WinDataGridCertificadosRenovacion As Gui.Forms.WinDataGrid
    Friend WithEvents PanelRedondo1 As SolteVan.EvlaRex.PanelRedondo
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonGuardar As Gui.Forms.WinButton
    Friend WithEvents PanelRedondo2 As SolteVan.EvlaRex.PanelRedondo
    Friend WithEvents buttonCancelarRev As Gui.Forms.WinButton
    Friend WithEvents buttonGuardarRev As Gui.Forms.WinButton
    Friend WithEvents Labelregistros As Gui.Forms.WinLabel
    Public WithEvents textboxregistrosrev As Gui.Forms.WinTextBox
    Friend WithEvents Labelregistrosrrev As Gui.Forms.WinLabel
    Public WithEvents textboxRegistros As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelRenovacion As Gui.Forms.WinLabel
    Friend WithEvents WinLabelCertificados As Gui.Forms.WinLabel

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridStyleInfo2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.WinDataGridCertificados = New Gui.Forms.WinDataGrid
        Me.textboxColegiado = New Gui.Forms.WinTextBox
        Me.LabelColegiado = New Gui.Forms.WinLabel
        Me.WinDataGridCertificadosRenovacion = New Gui.Forms.WinDataGrid
        Me.PanelRedondo1 = New SolteVan.EvlaRex.PanelRedondo
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonGuardar = New Gui.Forms.WinButton
        Me.PanelRedondo2 = New SolteVan.EvlaRex.PanelRedondo
        Me.buttonCancelarRev = New Gui.Forms.WinButton
        Me.buttonGuardarRev = New Gui.Forms.WinButton
        Me.textboxRegistros = New Gui.Forms.WinTextBox
        Me.Labelregistros = New Gui.Forms.WinLabel
        Me.textboxregistrosrev = New Gui.Forms.WinTextBox
        Me.Labelregistrosrrev = New Gui.Forms.WinLabel
        Me.WinLabelRenovacion = New Gui.Forms.WinLabel
        Me.WinLabelCertificados = New Gui.Forms.WinLabel
        CType(Me.WinDataGridCertificados, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinDataGridCertificadosRenovacion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRedondo1.SuspendLayout()
        Me.PanelRedondo2.SuspendLayout()
        Me.SuspendLayout()
        '
        'WinDataGridCertificados
        '
        Me.WinDataGridCertificados.AllowDragSelectedCols = True
        Me.WinDataGridCertificados.AllowResizeToFit = False
        Me.WinDataGridCertificados.AllowSelection = CType(207, Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.WinDataGridCertificados.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.WinDataGridCertificados.BackColor = System.Drawing.Color.White
        Me.WinDataGridCertificados.ExtendedTextColumns = Nothing
        Me.WinDataGridCertificados.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinDataGridCertificados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.WinDataGridCertificados.Location = New System.Drawing.Point(16, 72)
        Me.WinDataGridCertificados.Name = "WinDataGridCertificados"
        Me.WinDataGridCertificados.Properties.BackgroundColor = System.Drawing.Color.White
        Me.WinDataGridCertificados.Properties.DisplayHorzLines = False
        Me.WinDataGridCertificados.Properties.DisplayVertLines = False
        Me.WinDataGridCertificados.ResourceKeyForTooltip = Nothing
        Me.WinDataGridCertificados.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideFloodFill
        Me.WinDataGridCertificados.ShowHandCursor = False
        Me.WinDataGridCertificados.ShowPopUpForText = False
        Me.WinDataGridCertificados.Size = New System.Drawing.Size(1040, 288)
        Me.WinDataGridCertificados.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.WinDataGridCertificados.TabIndex = 6
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.WinDataGridCertificados.TableStyle = GridStyleInfo1
        Me.WinDataGridCertificados.ThemesEnabled = True
        '
        'textboxColegiado
        '
        Me.textboxColegiado.AllowChangeColor = False
        Me.textboxColegiado.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxColegiado.DecimalNumber = 0
        Me.textboxColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxColegiado.Location = New System.Drawing.Point(72, 16)
        Me.textboxColegiado.MaxLength = 12
        Me.textboxColegiado.Name = "textboxColegiado"
        Me.textboxColegiado.NumberOfDecimalDigits = 0
        Me.textboxColegiado.ResourceKeyForTooltip = Nothing
        Me.textboxColegiado.Size = New System.Drawing.Size(64, 24)
        Me.textboxColegiado.StoreDecimalNumber = False
        Me.textboxColegiado.TabIndex = 0
        Me.textboxColegiado.Text = ""
        '
        'LabelColegiado
        '
        Me.LabelColegiado.AllowChangeColor = False
        Me.LabelColegiado.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelColegiado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelColegiado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelColegiado.Location = New System.Drawing.Point(24, 16)
        Me.LabelColegiado.Multiline = True
        Me.LabelColegiado.Name = "LabelColegiado"
        Me.LabelColegiado.ReadOnly = True
        Me.LabelColegiado.ResourceKeyForTooltip = Nothing
        Me.LabelColegiado.Size = New System.Drawing.Size(48, 20)
        Me.LabelColegiado.TabIndex = 17
        Me.LabelColegiado.TabStop = False
        Me.LabelColegiado.Text = ""
        '
        'WinDataGridCertificadosRenovacion
        '
        Me.WinDataGridCertificadosRenovacion.AllowDragSelectedCols = True
        Me.WinDataGridCertificadosRenovacion.AllowResizeToFit = False
        Me.WinDataGridCertificadosRenovacion.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.WinDataGridCertificadosRenovacion.BackColor = System.Drawing.Color.White
        Me.WinDataGridCertificadosRenovacion.ExtendedTextColumns = Nothing
        Me.WinDataGridCertificadosRenovacion.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinDataGridCertificadosRenovacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinDataGridCertificadosRenovacion.Location = New System.Drawing.Point(16, 416)
        Me.WinDataGridCertificadosRenovacion.Name = "WinDataGridCertificadosRenovacion"
        Me.WinDataGridCertificadosRenovacion.Properties.BackgroundColor = System.Drawing.Color.White
        Me.WinDataGridCertificadosRenovacion.Properties.DisplayHorzLines = False
        Me.WinDataGridCertificadosRenovacion.Properties.DisplayVertLines = False
        Me.WinDataGridCertificadosRenovacion.ResourceKeyForTooltip = Nothing
        Me.WinDataGridCertificadosRenovacion.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideFloodFill
        Me.WinDataGridCertificadosRenovacion.ShowHandCursor = False
        Me.WinDataGridCertificadosRenovacion.ShowPopUpForText = False
        Me.WinDataGridCertificadosRenovacion.Size = New System.Drawing.Size(1040, 176)
        Me.WinDataGridCertificadosRenovacion.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.SingleClick
        Me.WinDataGridCertificadosRenovacion.TabIndex = 33
        GridStyleInfo2.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo2.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo2.Font.Bold = False
        GridStyleInfo2.Font.Facename = "Tahoma"
        GridStyleInfo2.Font.Italic = False
        GridStyleInfo2.Font.Size = 8.0!
        GridStyleInfo2.Font.Strikeout = False
        GridStyleInfo2.Font.Underline = False
        Me.WinDataGridCertificadosRenovacion.TableStyle = GridStyleInfo2
        Me.WinDataGridCertificadosRenovacion.ThemesEnabled = True
        '
        'PanelRedondo1
        '
        Me.PanelRedondo1.AllowChangeColor = False
        Me.PanelRedondo1.BackColor = System.Drawing.Color.Transparent
        Me.PanelRedondo1.Controls.Add(Me.buttonCancelar)
        Me.PanelRedondo1.Controls.Add(Me.buttonGuardar)
        Me.PanelRedondo1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelRedondo1.Location = New System.Drawing.Point(896, 368)
        Me.PanelRedondo1.Name = "PanelRedondo1"
        Me.PanelRedondo1.Size = New System.Drawing.Size(152, 40)
        Me.PanelRedondo1.TabIndex = 25
        '
        'buttonCancelar
        '
        Me.buttonCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(80, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(64, 24)
        Me.buttonCancelar.TabIndex = 8
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonGuardar
        '
        Me.buttonGuardar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(8, 8)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(64, 24)
        Me.buttonGuardar.TabIndex = 7
        Me.buttonGuardar.Text = "Aceptar"
        '
        'PanelRedondo2
        '
        Me.PanelRedondo2.AllowChangeColor = False
        Me.PanelRedondo2.BackColor = System.Drawing.Color.Transparent
        Me.PanelRedondo2.Controls.Add(Me.buttonCancelarRev)
        Me.PanelRedondo2.Controls.Add(Me.buttonGuardarRev)
        Me.PanelRedondo2.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelRedondo2.Location = New System.Drawing.Point(896, 600)
        Me.PanelRedondo2.Name = "PanelRedondo2"
        Me.PanelRedondo2.Size = New System.Drawing.Size(152, 40)
        Me.PanelRedondo2.TabIndex = 26
        '
        'buttonCancelarRev
        '
        Me.buttonCancelarRev.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCancelarRev.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelarRev.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelarRev.Location = New System.Drawing.Point(80, 8)
        Me.buttonCancelarRev.Name = "buttonCancelarRev"
        Me.buttonCancelarRev.ResourceKeyForBgImage = Nothing
        Me.buttonCancelarRev.ResourceKeyForTooltip = Nothing
        Me.buttonCancelarRev.Size = New System.Drawing.Size(64, 24)
        Me.buttonCancelarRev.TabIndex = 8
        Me.buttonCancelarRev.Text = "Cancelar"
        '
        'buttonGuardarRev
        '
        Me.buttonGuardarRev.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonGuardarRev.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardarRev.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardarRev.Location = New System.Drawing.Point(8, 8)
        Me.buttonGuardarRev.Name = "buttonGuardarRev"
        Me.buttonGuardarRev.ResourceKeyForBgImage = Nothing
        Me.buttonGuardarRev.ResourceKeyForTooltip = Nothing
        Me.buttonGuardarRev.Size = New System.Drawing.Size(64, 24)
        Me.buttonGuardarRev.TabIndex = 7
        Me.buttonGuardarRev.Text = "Aceptar"
        '
        'textboxRegistros
        '
        Me.textboxRegistros.AllowChangeColor = False
        Me.textboxRegistros.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxRegistros.DecimalNumber = 0
        Me.textboxRegistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxRegistros.Location = New System.Drawing.Point(832, 376)
        Me.textboxRegistros.MaxLength = 250
        Me.textboxRegistros.Name = "textboxRegistros"
        Me.textboxRegistros.NumberOfDecimalDigits = 2
        Me.textboxRegistros.ResourceKeyForTooltip = Nothing
        Me.textboxRegistros.Size = New System.Drawing.Size(48, 24)
        Me.textboxRegistros.StoreDecimalNumber = False
        Me.textboxRegistros.TabIndex = 28
        Me.textboxRegistros.Text = ""
        '
        'Labelregistros
        '
        Me.Labelregistros.AllowChangeColor = False
        Me.Labelregistros.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Labelregistros.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labelregistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labelregistros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labelregistros.Location = New System.Drawing.Point(704, 376)
        Me.Labelregistros.Multiline = True
        Me.Labelregistros.Name = "Labelregistros"
        Me.Labelregistros.ReadOnly = True
        Me.Labelregistros.ResourceKeyForTooltip = Nothing
        Me.Labelregistros.Size = New System.Drawing.Size(128, 20)
        Me.Labelregistros.TabIndex = 27
        Me.Labelregistros.TabStop = False
        Me.Labelregistros.Text = "Registros atopados:"
        '
        'textboxregistrosrev
        '
        Me.textboxregistrosrev.AllowChangeColor = False
        Me.textboxregistrosrev.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxregistrosrev.DecimalNumber = 0
        Me.textboxregistrosrev.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxregistrosrev.Location = New System.Drawing.Point(832, 608)
        Me.textboxregistrosrev.MaxLength = 250
        Me.textboxregistrosrev.Name = "textboxregistrosrev"
        Me.textboxregistrosrev.NumberOfDecimalDigits = 2
        Me.textboxregistrosrev.ResourceKeyForTooltip = Nothing
        Me.textboxregistrosrev.Size = New System.Drawing.Size(48, 24)
        Me.textboxregistrosrev.StoreDecimalNumber = False
        Me.textboxregistrosrev.TabIndex = 32
        Me.textboxregistrosrev.Text = ""
        '
        'Labelregistrosrrev
        '
        Me.Labelregistrosrrev.AllowChangeColor = False
        Me.Labelregistrosrrev.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Labelregistrosrrev.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labelregistrosrrev.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labelregistrosrrev.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labelregistrosrrev.Location = New System.Drawing.Point(704, 608)
        Me.Labelregistrosrrev.Multiline = True
        Me.Labelregistrosrrev.Name = "Labelregistrosrrev"
        Me.Labelregistrosrrev.ReadOnly = True
        Me.Labelregistrosrrev.ResourceKeyForTooltip = Nothing
        Me.Labelregistrosrrev.Size = New System.Drawing.Size(128, 20)
        Me.Labelregistrosrrev.TabIndex = 31
        Me.Labelregistrosrrev.TabStop = False
        Me.Labelregistrosrrev.Text = "Registros atopados:"
        '
        'WinLabelRenovacion
        '
        Me.WinLabelRenovacion.AllowChangeColor = False
        Me.WinLabelRenovacion.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelRenovacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelRenovacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelRenovacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelRenovacion.Location = New System.Drawing.Point(16, 392)
        Me.WinLabelRenovacion.Multiline = True
        Me.WinLabelRenovacion.Name = "WinLabelRenovacion"
        Me.WinLabelRenovacion.ReadOnly = True
        Me.WinLabelRenovacion.ResourceKeyForTooltip = Nothing
        Me.WinLabelRenovacion.Size = New System.Drawing.Size(400, 16)
        Me.WinLabelRenovacion.TabIndex = 34
        Me.WinLabelRenovacion.TabStop = False
        Me.WinLabelRenovacion.Text = "Datos Certificado dipsonible para renovación"
        '
        'WinLabelCertificados
        '
        Me.WinLabelCertificados.AllowChangeColor = False
        Me.WinLabelCertificados.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelCertificados.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelCertificados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelCertificados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelCertificados.Location = New System.Drawing.Point(16, 48)
        Me.WinLabelCertificados.Multiline = True
        Me.WinLabelCertificados.Name = "WinLabelCertificados"
        Me.WinLabelCertificados.ReadOnly = True
        Me.WinLabelCertificados.ResourceKeyForTooltip = Nothing
        Me.WinLabelCertificados.Size = New System.Drawing.Size(400, 16)
        Me.WinLabelCertificados.TabIndex = 35
        Me.WinLabelCertificados.TabStop = False
        Me.WinLabelCertificados.Text = "Datos Certificados"
        '
        'FormGestionCertificados
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1072, 646)
        Me.Controls.Add(Me.WinLabelCertificados)
        Me.Controls.Add(Me.WinLabelRenovacion)
        Me.Controls.Add(Me.textboxregistrosrev)
        Me.Controls.Add(Me.Labelregistrosrrev)
        Me.Controls.Add(Me.textboxRegistros)
        Me.Controls.Add(Me.Labelregistros)
        Me.Controls.Add(Me.PanelRedondo2)
        Me.Controls.Add(Me.PanelRedondo1)
        Me.Controls.Add(Me.WinDataGridCertificadosRenovacion)
        Me.Controls.Add(Me.LabelColegiado)
        Me.Controls.Add(Me.textboxColegiado)
        Me.Controls.Add(Me.WinDataGridCertificados)
        Me.Name = "FormGestionCertificados"
        Me.Text = "Certificados"
        Me.Controls.SetChildIndex(Me.WinDataGridCertificados, 0)
        Me.Controls.SetChildIndex(Me.textboxColegiado, 0)
        Me.Controls.SetChildIndex(Me.LabelColegiado, 0)
        Me.Controls.SetChildIndex(Me.WinDataGridCertificadosRenovacion, 0)
        Me.Controls.SetChildIndex(Me.PanelRedondo1, 0)
        Me.Controls.SetChildIndex(Me.PanelRedondo2, 0)
        Me.Controls.SetChildIndex(Me.Labelregistros, 0)
        Me.Controls.SetChildIndex(Me.textboxRegistros, 0)
        Me.Controls.SetChildIndex(Me.Labelregistrosrrev, 0)
        Me.Controls.SetChildIndex(Me.textboxregistrosrev, 0)
        Me.Controls.SetChildIndex(Me.WinLabelRenovacion, 0)
        Me.Controls.SetChildIndex(Me.WinLabelCertificados, 0)
        CType(Me.WinDataGridCertificados, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinDataGridCertificadosRenovacion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRedondo1.ResumeLayout(False)
        Me.PanelRedondo2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents WinMenuVerLogSincros As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuVerErroresComprobandoTortafen As Gui.Forms.WinXPContextMenuItem
End Class
