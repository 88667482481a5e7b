Partial Class FormAvisosManuales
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

    Friend WithEvents labelEntidad As Gui.Forms.WinLabel
    Friend WithEvents comboEntidad As Gui.Forms.WinComboBox
    Friend WithEvents ListViewHistorico As Gui.Forms.WinListView
    Friend WithEvents labelAvisosPendientes As Gui.Forms.WinLabel
    Friend WithEvents labelHistoricoAvisos As Gui.Forms.WinLabel
    Friend WithEvents GridColaAvisos As Gui.Forms.WinDataGrid
    Friend WithEvents PrintPreviewDialogAviso As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents ComboEntidadEncargante As Gui.Forms.WinComboBox
    Friend WithEvents WinRadioEnc As Gui.Forms.WinRadioButton
    Friend WithEvents WinRadioCol As Gui.Forms.WinRadioButton
    Friend WithEvents CheckBoxVisado As Gui.Forms.WinCheckBox
    Friend WithEvents CheckBoxEconomicos As Gui.Forms.WinCheckBox
    Friend WithEvents Labelveraviso As Gui.Forms.WinLabel
    Friend WithEvents winradioOtros As Gui.Forms.WinRadioButton
    Friend WithEvents WinComboBoxTiposSeriesEnc As Gui.Forms.WinComboBox
    Friend WithEvents WinComboBoxTiposSeriesCol As Gui.Forms.WinComboBox
    Friend WithEvents LabelSerie As Gui.Forms.WinLabel
    Friend WithEvents WinCheckBoxHistorico As Gui.Forms.WinCheckBox

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo



        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormAvisosManuales))
        Me.labelEntidad = New Gui.Forms.WinLabel
        Me.comboEntidad = New Gui.Forms.WinComboBox
        Me.ListViewHistorico = New Gui.Forms.WinListView
        Me.labelAvisosPendientes = New Gui.Forms.WinLabel
        Me.labelHistoricoAvisos = New Gui.Forms.WinLabel
        Me.GridColaAvisos = New Gui.Forms.WinDataGrid
        Me.PrintPreviewDialogAviso = New System.Windows.Forms.PrintPreviewDialog
        Me.ComboEntidadEncargante = New Gui.Forms.WinComboBox
        Me.WinRadioEnc = New Gui.Forms.WinRadioButton
        Me.WinRadioCol = New Gui.Forms.WinRadioButton
        Me.CheckBoxVisado = New Gui.Forms.WinCheckBox
        Me.CheckBoxEconomicos = New Gui.Forms.WinCheckBox
        Me.Labelveraviso = New Gui.Forms.WinLabel
        Me.winradioOtros = New Gui.Forms.WinRadioButton
        Me.WinComboBoxTiposSeriesCol = New Gui.Forms.WinComboBox
        Me.LabelSerie = New Gui.Forms.WinLabel
        Me.WinComboBoxTiposSeriesEnc = New Gui.Forms.WinComboBox
        Me.WinCheckBoxHistorico = New Gui.Forms.WinCheckBox
        CType(Me.GridColaAvisos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labelEntidad
        '
        Me.labelEntidad.AllowChangeColor = False
        Me.labelEntidad.BackColor = System.Drawing.SystemColors.Window
        Me.labelEntidad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEntidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEntidad.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEntidad.Location = New System.Drawing.Point(32, 40)
        Me.labelEntidad.Multiline = True
        Me.labelEntidad.Name = "labelEntidad"
        Me.labelEntidad.ReadOnly = True
        Me.labelEntidad.ResourceKeyForTooltip = Nothing
        Me.labelEntidad.Size = New System.Drawing.Size(80, 16)
        Me.labelEntidad.TabIndex = 16
        Me.labelEntidad.TabStop = False
        Me.labelEntidad.Text = "Destinatario"
        Me.labelEntidad.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'comboEntidad
        '
        Me.comboEntidad.AllowChangeColor = False
        Me.comboEntidad.AutoComplete = False
        Me.comboEntidad.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboEntidad.DisplayMember = Nothing
        Me.comboEntidad.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboEntidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboEntidad.Location = New System.Drawing.Point(112, 32)
        Me.comboEntidad.Name = "comboEntidad"
        Me.comboEntidad.ResourceKeyForTooltip = Nothing
        Me.comboEntidad.Size = New System.Drawing.Size(520, 24)
        Me.comboEntidad.TabIndex = 18
        Me.comboEntidad.ValueMember = Nothing
        '
        'ListViewHistorico
        '
        Me.ListViewHistorico.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.ListViewHistorico.AllowColumnReorder = True
        Me.ListViewHistorico.BackColor = System.Drawing.Color.White
        Me.ListViewHistorico.FullRowSelect = True
        Me.ListViewHistorico.HoverSelection = True
        Me.ListViewHistorico.Location = New System.Drawing.Point(32, 360)
        Me.ListViewHistorico.Name = "ListViewHistorico"
        Me.ListViewHistorico.ResourceKeyForToolTip = Nothing
        Me.ListViewHistorico.ShowHandCursor = True
        Me.ListViewHistorico.Size = New System.Drawing.Size(670, 216)
        Me.ListViewHistorico.TabIndex = 20
        Me.ListViewHistorico.UseCompatibleStateImageBehavior = False
        Me.ListViewHistorico.View = System.Windows.Forms.View.Details
        '
        'labelAvisosPendientes
        '
        Me.labelAvisosPendientes.AllowChangeColor = False
        Me.labelAvisosPendientes.BackColor = System.Drawing.SystemColors.Window
        Me.labelAvisosPendientes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAvisosPendientes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelAvisosPendientes.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelAvisosPendientes.Location = New System.Drawing.Point(48, 104)
        Me.labelAvisosPendientes.Multiline = True
        Me.labelAvisosPendientes.Name = "labelAvisosPendientes"
        Me.labelAvisosPendientes.ReadOnly = True
        Me.labelAvisosPendientes.ResourceKeyForTooltip = Nothing
        Me.labelAvisosPendientes.Size = New System.Drawing.Size(256, 16)
        Me.labelAvisosPendientes.TabIndex = 21
        Me.labelAvisosPendientes.TabStop = False
        Me.labelAvisosPendientes.Text = "Avisos manuales pendientes"
        '
        'labelHistoricoAvisos
        '
        Me.labelHistoricoAvisos.AllowChangeColor = False
        Me.labelHistoricoAvisos.BackColor = System.Drawing.SystemColors.Window
        Me.labelHistoricoAvisos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelHistoricoAvisos.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelHistoricoAvisos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelHistoricoAvisos.Location = New System.Drawing.Point(48, 344)
        Me.labelHistoricoAvisos.Multiline = True
        Me.labelHistoricoAvisos.Name = "labelHistoricoAvisos"
        Me.labelHistoricoAvisos.ReadOnly = True
        Me.labelHistoricoAvisos.ResourceKeyForTooltip = Nothing
        Me.labelHistoricoAvisos.Size = New System.Drawing.Size(264, 16)
        Me.labelHistoricoAvisos.TabIndex = 22
        Me.labelHistoricoAvisos.TabStop = False
        Me.labelHistoricoAvisos.Text = "Histórico avisos manuales"
        '
        'GridColaAvisos
        '
        Me.GridColaAvisos.AllowDragSelectedCols = True
        Me.GridColaAvisos.AllowResizeToFit = False
        Me.GridColaAvisos.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridColaAvisos.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridColaAvisos.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.GridColaAvisos.ControllerOptions = CType(115, Syncfusion.Windows.Forms.Grid.GridControllerOptions)
        Me.GridColaAvisos.ExtendedTextColumns = Nothing
        Me.GridColaAvisos.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridColaAvisos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridColaAvisos.Location = New System.Drawing.Point(32, 120)
        Me.GridColaAvisos.Name = "GridColaAvisos"
        Me.GridColaAvisos.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridColaAvisos.ResourceKeyForTooltip = Nothing
        Me.GridColaAvisos.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridColaAvisos.ShowHandCursor = True
        Me.GridColaAvisos.ShowPopUpForText = False
        Me.GridColaAvisos.Size = New System.Drawing.Size(670, 216)
        Me.GridColaAvisos.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridColaAvisos.TabIndex = 23
        GridStyleInfo1.CheckBoxOptions.CheckedValue = CType("1", Object)
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = CType("0", Object)
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridColaAvisos.TableStyle = GridStyleInfo1
        Me.GridColaAvisos.Text = "WinDataGrid1"
        Me.GridColaAvisos.ThemesEnabled = True
        '
        'PrintPreviewDialogAviso
        '
        Me.PrintPreviewDialogAviso.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogAviso.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogAviso.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialogAviso.Enabled = True
        Me.PrintPreviewDialogAviso.Icon = CType(resources.GetObject("PrintPreviewDialogAviso.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialogAviso.Name = "PrintPreviewDialogAviso"
        Me.PrintPreviewDialogAviso.Visible = False
        '
        'ComboEntidadEncargante
        '
        Me.ComboEntidadEncargante.AllowChangeColor = False
        Me.ComboEntidadEncargante.AutoComplete = False
        Me.ComboEntidadEncargante.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboEntidadEncargante.DisplayMember = Nothing
        Me.ComboEntidadEncargante.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboEntidadEncargante.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboEntidadEncargante.Location = New System.Drawing.Point(112, 32)
        Me.ComboEntidadEncargante.Name = "ComboEntidadEncargante"
        Me.ComboEntidadEncargante.ResourceKeyForTooltip = Nothing
        Me.ComboEntidadEncargante.Size = New System.Drawing.Size(512, 24)
        Me.ComboEntidadEncargante.TabIndex = 24
        Me.ComboEntidadEncargante.ValueMember = Nothing
        '
        'WinRadioEnc
        '
        Me.WinRadioEnc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinRadioEnc.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRadioEnc.Location = New System.Drawing.Point(328, 14)
        Me.WinRadioEnc.Name = "WinRadioEnc"
        Me.WinRadioEnc.ResourceKeyForTooltip = Nothing
        Me.WinRadioEnc.Size = New System.Drawing.Size(112, 16)
        Me.WinRadioEnc.TabIndex = 26
        Me.WinRadioEnc.Text = "Encargantes"
        '
        'WinRadioCol
        '
        Me.WinRadioCol.Checked = True
        Me.WinRadioCol.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinRadioCol.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRadioCol.Location = New System.Drawing.Point(176, 14)
        Me.WinRadioCol.Name = "WinRadioCol"
        Me.WinRadioCol.ResourceKeyForTooltip = Nothing
        Me.WinRadioCol.Size = New System.Drawing.Size(112, 16)
        Me.WinRadioCol.TabIndex = 25
        Me.WinRadioCol.TabStop = True
        Me.WinRadioCol.Text = "Colegiados"
        '
        'CheckBoxVisado
        '
        Me.CheckBoxVisado.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxVisado.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.CheckBoxVisado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxVisado.Location = New System.Drawing.Point(440, 104)
        Me.CheckBoxVisado.Name = "CheckBoxVisado"
        Me.CheckBoxVisado.ResourceKeyForTooltip = Nothing
        Me.CheckBoxVisado.Size = New System.Drawing.Size(136, 16)
        Me.CheckBoxVisado.TabIndex = 265
        Me.CheckBoxVisado.Text = "Incidencias\Retenciones"
        Me.CheckBoxVisado.Visible = False
        '
        'CheckBoxEconomicos
        '
        Me.CheckBoxEconomicos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxEconomicos.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.CheckBoxEconomicos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxEconomicos.Location = New System.Drawing.Point(584, 104)
        Me.CheckBoxEconomicos.Name = "CheckBoxEconomicos"
        Me.CheckBoxEconomicos.ResourceKeyForTooltip = Nothing
        Me.CheckBoxEconomicos.Size = New System.Drawing.Size(80, 16)
        Me.CheckBoxEconomicos.TabIndex = 266
        Me.CheckBoxEconomicos.Text = "Economicos"
        Me.CheckBoxEconomicos.Visible = False
        '
        'Labelveraviso
        '
        Me.Labelveraviso.AllowChangeColor = False
        Me.Labelveraviso.BackColor = System.Drawing.SystemColors.Window
        Me.Labelveraviso.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labelveraviso.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.Labelveraviso.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labelveraviso.Location = New System.Drawing.Point(376, 104)
        Me.Labelveraviso.Multiline = True
        Me.Labelveraviso.Name = "Labelveraviso"
        Me.Labelveraviso.ReadOnly = True
        Me.Labelveraviso.ResourceKeyForTooltip = Nothing
        Me.Labelveraviso.Size = New System.Drawing.Size(64, 16)
        Me.Labelveraviso.TabIndex = 267
        Me.Labelveraviso.TabStop = False
        Me.Labelveraviso.Text = "Ver avisos:"
        Me.Labelveraviso.Visible = False
        '
        'winradioOtros
        '
        Me.winradioOtros.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.winradioOtros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.winradioOtros.Location = New System.Drawing.Point(496, 14)
        Me.winradioOtros.Name = "winradioOtros"
        Me.winradioOtros.ResourceKeyForTooltip = Nothing
        Me.winradioOtros.Size = New System.Drawing.Size(80, 16)
        Me.winradioOtros.TabIndex = 268
        Me.winradioOtros.Text = "Renuncias"
        '
        'WinComboBoxTiposSeriesCol
        '
        Me.WinComboBoxTiposSeriesCol.AllowChangeColor = False
        Me.WinComboBoxTiposSeriesCol.AutoComplete = False
        Me.WinComboBoxTiposSeriesCol.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinComboBoxTiposSeriesCol.DisplayMember = Nothing
        Me.WinComboBoxTiposSeriesCol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxTiposSeriesCol.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxTiposSeriesCol.Location = New System.Drawing.Point(160, 64)
        Me.WinComboBoxTiposSeriesCol.Name = "WinComboBoxTiposSeriesCol"
        Me.WinComboBoxTiposSeriesCol.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxTiposSeriesCol.Size = New System.Drawing.Size(416, 24)
        Me.WinComboBoxTiposSeriesCol.TabIndex = 269
        Me.WinComboBoxTiposSeriesCol.ValueMember = Nothing
        '
        'LabelSerie
        '
        Me.LabelSerie.AllowChangeColor = False
        Me.LabelSerie.BackColor = System.Drawing.SystemColors.Window
        Me.LabelSerie.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelSerie.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelSerie.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelSerie.Location = New System.Drawing.Point(96, 72)
        Me.LabelSerie.Multiline = True
        Me.LabelSerie.Name = "LabelSerie"
        Me.LabelSerie.ReadOnly = True
        Me.LabelSerie.ResourceKeyForTooltip = Nothing
        Me.LabelSerie.Size = New System.Drawing.Size(56, 16)
        Me.LabelSerie.TabIndex = 270
        Me.LabelSerie.TabStop = False
        Me.LabelSerie.Text = "Tipo"
        Me.LabelSerie.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'WinComboBoxTiposSeriesEnc
        '
        Me.WinComboBoxTiposSeriesEnc.AllowChangeColor = False
        Me.WinComboBoxTiposSeriesEnc.AutoComplete = False
        Me.WinComboBoxTiposSeriesEnc.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinComboBoxTiposSeriesEnc.DisplayMember = Nothing
        Me.WinComboBoxTiposSeriesEnc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxTiposSeriesEnc.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxTiposSeriesEnc.Location = New System.Drawing.Point(160, 64)
        Me.WinComboBoxTiposSeriesEnc.Name = "WinComboBoxTiposSeriesEnc"
        Me.WinComboBoxTiposSeriesEnc.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxTiposSeriesEnc.Size = New System.Drawing.Size(416, 24)
        Me.WinComboBoxTiposSeriesEnc.TabIndex = 271
        Me.WinComboBoxTiposSeriesEnc.ValueMember = Nothing
        Me.WinComboBoxTiposSeriesEnc.Visible = False
        '
        'WinCheckBoxHistorico
        '
        Me.WinCheckBoxHistorico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinCheckBoxHistorico.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinCheckBoxHistorico.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.WinCheckBoxHistorico.Location = New System.Drawing.Point(640, 32)
        Me.WinCheckBoxHistorico.Name = "WinCheckBoxHistorico"
        Me.WinCheckBoxHistorico.ResourceKeyForTooltip = Nothing
        Me.WinCheckBoxHistorico.Size = New System.Drawing.Size(136, 16)
        Me.WinCheckBoxHistorico.TabIndex = 272
        Me.WinCheckBoxHistorico.Text = "Historico"
        '
        'FormAvisosManuales
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(896, 606)
        Me.Controls.Add(Me.WinCheckBoxHistorico)
        Me.Controls.Add(Me.WinComboBoxTiposSeriesEnc)
        Me.Controls.Add(Me.LabelSerie)
        Me.Controls.Add(Me.WinComboBoxTiposSeriesCol)
        Me.Controls.Add(Me.winradioOtros)
        Me.Controls.Add(Me.Labelveraviso)
        Me.Controls.Add(Me.CheckBoxEconomicos)
        Me.Controls.Add(Me.CheckBoxVisado)
        Me.Controls.Add(Me.WinRadioEnc)
        Me.Controls.Add(Me.WinRadioCol)
        Me.Controls.Add(Me.GridColaAvisos)
        Me.Controls.Add(Me.labelHistoricoAvisos)
        Me.Controls.Add(Me.labelAvisosPendientes)
        Me.Controls.Add(Me.ListViewHistorico)
        Me.Controls.Add(Me.comboEntidad)
        Me.Controls.Add(Me.labelEntidad)
        Me.Controls.Add(Me.ComboEntidadEncargante)
        Me.Name = "FormAvisosManuales"
        Me.Text = "FormAvisosHistorico"
        Me.Controls.SetChildIndex(Me.ComboEntidadEncargante, 0)
        Me.Controls.SetChildIndex(Me.labelEntidad, 0)
        Me.Controls.SetChildIndex(Me.comboEntidad, 0)
        Me.Controls.SetChildIndex(Me.ListViewHistorico, 0)
        Me.Controls.SetChildIndex(Me.labelAvisosPendientes, 0)
        Me.Controls.SetChildIndex(Me.labelHistoricoAvisos, 0)
        Me.Controls.SetChildIndex(Me.GridColaAvisos, 0)
        Me.Controls.SetChildIndex(Me.WinRadioCol, 0)
        Me.Controls.SetChildIndex(Me.WinRadioEnc, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxVisado, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxEconomicos, 0)
        Me.Controls.SetChildIndex(Me.Labelveraviso, 0)
        Me.Controls.SetChildIndex(Me.winradioOtros, 0)
        Me.Controls.SetChildIndex(Me.WinComboBoxTiposSeriesCol, 0)
        Me.Controls.SetChildIndex(Me.LabelSerie, 0)
        Me.Controls.SetChildIndex(Me.WinComboBoxTiposSeriesEnc, 0)
        Me.Controls.SetChildIndex(Me.WinCheckBoxHistorico, 0)
        CType(Me.GridColaAvisos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
