Partial Public Class FormConceptosResumenes
    Inherits Gui.Forms.WinForm

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents labelEntidad As Gui.Forms.WinLabel
    Friend WithEvents textboxEntidad As Gui.Forms.WinTextBox
    Friend WithEvents GridConceptos As Gui.Forms.WinDataGrid
    Friend WithEvents TextboxIva As Gui.Forms.WinTextBox
    Friend WithEvents TextboxImporte As Gui.Forms.WinTextBox
    Friend WithEvents textboxTotal As Gui.Forms.WinTextBox
    Friend WithEvents GridResumen As Gui.Forms.WinDataGrid
    Friend WithEvents groupboxConceptosEconomicos As Gui.Forms.WinGroupBox
    Friend WithEvents labelTotal As Gui.Forms.WinLabel
    Friend WithEvents labelTotalIva As Gui.Forms.WinLabel
    Friend WithEvents labelTotalImporte As Gui.Forms.WinLabel
    Friend WithEvents textboxNombre As Gui.Forms.WinTextBox
    Friend WithEvents labelNombre As Gui.Forms.WinLabel
    Friend WithEvents dtFecha As Gui.Forms.WinDateTimePicker
    Friend WithEvents LabelFecha As Gui.Forms.WinLabel
    Friend WithEvents PrintPreviewDialogResumenes As System.Windows.Forms.PrintPreviewDialog


#Region " Código generado por el Diseñador de Windows Forms "

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim TableStyle1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim TableStyle2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormConceptosResumenes))
        Me.labelEntidad = New Gui.Forms.WinLabel
        Me.textboxEntidad = New Gui.Forms.WinTextBox
        Me.groupboxConceptosEconomicos = New Gui.Forms.WinGroupBox
        Me.dtFecha = New Gui.Forms.WinDateTimePicker
        Me.LabelFecha = New Gui.Forms.WinLabel
        Me.textboxTotal = New Gui.Forms.WinTextBox
        Me.labelTotal = New Gui.Forms.WinLabel
        Me.GridResumen = New Gui.Forms.WinDataGrid
        Me.labelTotalIva = New Gui.Forms.WinLabel
        Me.TextboxIva = New Gui.Forms.WinTextBox
        Me.labelTotalImporte = New Gui.Forms.WinLabel
        Me.TextboxImporte = New Gui.Forms.WinTextBox
        Me.GridConceptos = New Gui.Forms.WinDataGrid
        Me.textboxNombre = New Gui.Forms.WinTextBox
        Me.labelNombre = New Gui.Forms.WinLabel
        Me.PrintPreviewDialogResumenes = New System.Windows.Forms.PrintPreviewDialog
        Me.groupboxConceptosEconomicos.SuspendLayout()
        CType(Me.GridResumen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridConceptos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labelEntidad
        '
        Me.labelEntidad.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelEntidad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEntidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEntidad.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelEntidad.Location = New System.Drawing.Point(24, 8)
        Me.labelEntidad.Multiline = True
        Me.labelEntidad.Name = "labelEntidad"
        Me.labelEntidad.ReadOnly = True
        Me.labelEntidad.ResourceKeyForTooltip = Nothing
        Me.labelEntidad.Size = New System.Drawing.Size(80, 24)
        Me.labelEntidad.TabIndex = 246
        Me.labelEntidad.TabStop = False
        Me.labelEntidad.Text = "Colegiado:"
        '
        'textboxEntidad
        '
        Me.textboxEntidad.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.textboxEntidad.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxEntidad.DecimalNumber = 0
        Me.textboxEntidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxEntidad.Location = New System.Drawing.Point(104, 8)
        Me.textboxEntidad.MaxLength = 5
        Me.textboxEntidad.Name = "textboxEntidad"
        Me.textboxEntidad.NumberOfDecimalDigits = 2
        Me.textboxEntidad.ResourceKeyForTooltip = Nothing
        Me.textboxEntidad.Size = New System.Drawing.Size(96, 24)
        Me.textboxEntidad.StoreDecimalNumber = False
        Me.textboxEntidad.TabIndex = 245
        Me.textboxEntidad.Text = ""
        '
        'groupboxConceptosEconomicos
        '
        Me.groupboxConceptosEconomicos.Controls.Add(Me.dtFecha)
        Me.groupboxConceptosEconomicos.Controls.Add(Me.LabelFecha)
        Me.groupboxConceptosEconomicos.Controls.Add(Me.textboxTotal)
        Me.groupboxConceptosEconomicos.Controls.Add(Me.labelTotal)
        Me.groupboxConceptosEconomicos.Controls.Add(Me.GridResumen)
        Me.groupboxConceptosEconomicos.Controls.Add(Me.labelTotalIva)
        Me.groupboxConceptosEconomicos.Controls.Add(Me.TextboxIva)
        Me.groupboxConceptosEconomicos.Controls.Add(Me.labelTotalImporte)
        Me.groupboxConceptosEconomicos.Controls.Add(Me.TextboxImporte)
        Me.groupboxConceptosEconomicos.Controls.Add(Me.GridConceptos)
        Me.groupboxConceptosEconomicos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupboxConceptosEconomicos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupboxConceptosEconomicos.Location = New System.Drawing.Point(24, 40)
        Me.groupboxConceptosEconomicos.Name = "groupboxConceptosEconomicos"
        Me.groupboxConceptosEconomicos.Size = New System.Drawing.Size(768, 392)
        Me.groupboxConceptosEconomicos.TabIndex = 247
        Me.groupboxConceptosEconomicos.TabStop = False
        Me.groupboxConceptosEconomicos.text = "Efectos Económicos Pendientes"
        '
        'dtFecha
        '
        Me.dtFecha.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.dtFecha.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.dtFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFecha.Location = New System.Drawing.Point(64, 272)
        Me.dtFecha.Name = "dtFecha"
        Me.dtFecha.Size = New System.Drawing.Size(96, 24)
        Me.dtFecha.TabIndex = 279
        Me.dtFecha.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'LabelFecha
        '
        Me.LabelFecha.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.LabelFecha.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFecha.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelFecha.Location = New System.Drawing.Point(16, 272)
        Me.LabelFecha.Multiline = True
        Me.LabelFecha.Name = "LabelFecha"
        Me.LabelFecha.ReadOnly = True
        Me.LabelFecha.ResourceKeyForTooltip = Nothing
        Me.LabelFecha.Size = New System.Drawing.Size(48, 24)
        Me.LabelFecha.TabIndex = 278
        Me.LabelFecha.TabStop = False
        Me.LabelFecha.Text = "Fecha"
        '
        'textboxTotal
        '
        Me.textboxTotal.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.textboxTotal.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxTotal.DecimalNumber = 0
        Me.textboxTotal.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.textboxTotal.Location = New System.Drawing.Point(664, 272)
        Me.textboxTotal.Name = "textboxTotal"
        Me.textboxTotal.NumberOfDecimalDigits = 2
        Me.textboxTotal.ResourceKeyForTooltip = Nothing
        Me.textboxTotal.Size = New System.Drawing.Size(88, 23)
        Me.textboxTotal.StoreDecimalNumber = True
        Me.textboxTotal.TabIndex = 261
        Me.textboxTotal.Text = ""
        '
        'labelTotal
        '
        Me.labelTotal.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelTotal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTotal.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelTotal.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelTotal.Location = New System.Drawing.Point(608, 272)
        Me.labelTotal.Multiline = True
        Me.labelTotal.Name = "labelTotal"
        Me.labelTotal.ReadOnly = True
        Me.labelTotal.ResourceKeyForTooltip = Nothing
        Me.labelTotal.Size = New System.Drawing.Size(56, 24)
        Me.labelTotal.TabIndex = 260
        Me.labelTotal.TabStop = False
        Me.labelTotal.Text = "Total:"
        '
        'GridResumen
        '
        Me.GridResumen.AllowDragSelectedCols = True
        Me.GridResumen.AllowResizeToFit = False
        Me.GridResumen.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(64, Byte), CType(250, Byte), CType(188, Byte), CType(108, Byte))
        Me.GridResumen.BackColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.GridResumen.ExtendedTextColumns = Nothing
        Me.GridResumen.Font = CType(New System.Drawing.Font("Tahoma", 8.0!), System.Drawing.Font)
        Me.GridResumen.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.GridResumen.Location = New System.Drawing.Point(16, 312)
        Me.GridResumen.Name = "GridResumen"
        Me.GridResumen.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.GridResumen.ResourceKeyForTooltip = Nothing
        Me.GridResumen.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridResumen.ShowHandCursor = False
        Me.GridResumen.ShowPopUpForText = False
        Me.GridResumen.Size = New System.Drawing.Size(736, 64)
        Me.GridResumen.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridResumen.TabIndex = 259
        TableStyle1.Font.Bold = False
        TableStyle1.Font.Facename = "Tahoma"
        TableStyle1.Font.Italic = False
        TableStyle1.Font.Size = 8.0!
        TableStyle1.Font.Strikeout = False
        TableStyle1.Font.Underline = False
        Me.GridResumen.TableStyle = TableStyle1
        Me.GridResumen.ThemesEnabled = True
        '
        'labelTotalIva
        '
        Me.labelTotalIva.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelTotalIva.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTotalIva.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelTotalIva.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelTotalIva.Location = New System.Drawing.Point(432, 272)
        Me.labelTotalIva.Multiline = True
        Me.labelTotalIva.Name = "labelTotalIva"
        Me.labelTotalIva.ReadOnly = True
        Me.labelTotalIva.ResourceKeyForTooltip = Nothing
        Me.labelTotalIva.Size = New System.Drawing.Size(72, 24)
        Me.labelTotalIva.TabIndex = 256
        Me.labelTotalIva.TabStop = False
        Me.labelTotalIva.Text = "Total Iva:"
        '
        'TextboxIva
        '
        Me.TextboxIva.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.TextboxIva.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextboxIva.DecimalNumber = 0
        Me.TextboxIva.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextboxIva.Location = New System.Drawing.Point(504, 272)
        Me.TextboxIva.Name = "TextboxIva"
        Me.TextboxIva.NumberOfDecimalDigits = 2
        Me.TextboxIva.ResourceKeyForTooltip = Nothing
        Me.TextboxIva.Size = New System.Drawing.Size(88, 23)
        Me.TextboxIva.StoreDecimalNumber = True
        Me.TextboxIva.TabIndex = 255
        Me.TextboxIva.Text = ""
        '
        'labelTotalImporte
        '
        Me.labelTotalImporte.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelTotalImporte.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTotalImporte.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelTotalImporte.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelTotalImporte.Location = New System.Drawing.Point(224, 272)
        Me.labelTotalImporte.Multiline = True
        Me.labelTotalImporte.Name = "labelTotalImporte"
        Me.labelTotalImporte.ReadOnly = True
        Me.labelTotalImporte.ResourceKeyForTooltip = Nothing
        Me.labelTotalImporte.Size = New System.Drawing.Size(104, 24)
        Me.labelTotalImporte.TabIndex = 254
        Me.labelTotalImporte.TabStop = False
        Me.labelTotalImporte.Text = "Total Importe:"
        '
        'TextboxImporte
        '
        Me.TextboxImporte.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.TextboxImporte.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextboxImporte.DecimalNumber = 0
        Me.TextboxImporte.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextboxImporte.Location = New System.Drawing.Point(328, 272)
        Me.TextboxImporte.Name = "TextboxImporte"
        Me.TextboxImporte.NumberOfDecimalDigits = 2
        Me.TextboxImporte.ResourceKeyForTooltip = Nothing
        Me.TextboxImporte.Size = New System.Drawing.Size(88, 23)
        Me.TextboxImporte.StoreDecimalNumber = True
        Me.TextboxImporte.TabIndex = 253
        Me.TextboxImporte.Text = ""
        '
        'GridConceptos
        '
        Me.GridConceptos.AllowDragSelectedCols = True
        Me.GridConceptos.AllowResizeToFit = False
        Me.GridConceptos.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(64, Byte), CType(250, Byte), CType(188, Byte), CType(108, Byte))
        Me.GridConceptos.BackColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.GridConceptos.ExtendedTextColumns = Nothing
        Me.GridConceptos.Font = CType(New System.Drawing.Font("Tahoma", 8.0!), System.Drawing.Font)
        Me.GridConceptos.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.GridConceptos.Location = New System.Drawing.Point(16, 24)
        Me.GridConceptos.Name = "GridConceptos"
        Me.GridConceptos.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.GridConceptos.ResourceKeyForTooltip = Nothing
        Me.GridConceptos.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridConceptos.ShowHandCursor = False
        Me.GridConceptos.ShowPopUpForText = False
        Me.GridConceptos.Size = New System.Drawing.Size(736, 240)
        Me.GridConceptos.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridConceptos.TabIndex = 14
        TableStyle2.CheckBoxOptions.CheckedValue = "1"
        TableStyle2.CheckBoxOptions.UncheckedValue = "0"
        TableStyle2.Font.Bold = False
        TableStyle2.Font.Facename = "Tahoma"
        TableStyle2.Font.Italic = False
        TableStyle2.Font.Size = 8.0!
        TableStyle2.Font.Strikeout = False
        TableStyle2.Font.Underline = False
        Me.GridConceptos.TableStyle = TableStyle2
        Me.GridConceptos.ThemesEnabled = True
        '
        'textboxNombre
        '
        Me.textboxNombre.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.textboxNombre.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxNombre.DecimalNumber = 0
        Me.textboxNombre.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNombre.Location = New System.Drawing.Point(288, 8)
        Me.textboxNombre.Name = "textboxNombre"
        Me.textboxNombre.NumberOfDecimalDigits = 2
        Me.textboxNombre.ResourceKeyForTooltip = Nothing
        Me.textboxNombre.Size = New System.Drawing.Size(504, 24)
        Me.textboxNombre.StoreDecimalNumber = False
        Me.textboxNombre.TabIndex = 251
        Me.textboxNombre.Text = ""
        '
        'labelNombre
        '
        Me.labelNombre.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelNombre.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNombre.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelNombre.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelNombre.Location = New System.Drawing.Point(224, 8)
        Me.labelNombre.Multiline = True
        Me.labelNombre.Name = "labelNombre"
        Me.labelNombre.ReadOnly = True
        Me.labelNombre.ResourceKeyForTooltip = Nothing
        Me.labelNombre.Size = New System.Drawing.Size(64, 24)
        Me.labelNombre.TabIndex = 252
        Me.labelNombre.TabStop = False
        Me.labelNombre.Text = "Nombre:"
        '
        'PrintPreviewDialogResumenes
        '
        Me.PrintPreviewDialogResumenes.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogResumenes.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogResumenes.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialogResumenes.Enabled = True
        ' The form's .resx is not among the sources: without it the dialog keeps the default icon.
        Try
            Me.PrintPreviewDialogResumenes.Icon = CType(resources.GetObject("PrintPreviewDialogResumenes.Icon"), System.Drawing.Icon)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
        Me.PrintPreviewDialogResumenes.Location = New System.Drawing.Point(132, 174)
        Me.PrintPreviewDialogResumenes.MinimumSize = New System.Drawing.Size(375, 250)
        Me.PrintPreviewDialogResumenes.Name = "PrintPreviewDialogResumenes"
        Me.PrintPreviewDialogResumenes.TransparencyKey = System.Drawing.Color.Empty
        Me.PrintPreviewDialogResumenes.Visible = False
        '
        'FormConceptosResumenes
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(4, 11)
        Me.ClientSize = New System.Drawing.Size(872, 574)
        Me.Controls.Add(Me.labelNombre)
        Me.Controls.Add(Me.textboxNombre)
        Me.Controls.Add(Me.labelEntidad)
        Me.Controls.Add(Me.textboxEntidad)
        Me.Controls.Add(Me.groupboxConceptosEconomicos)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "FormConceptosResumenes"
        Me.Text = "Conceptos y Resumenes"
        Me.Controls.SetChildIndex(Me.groupboxConceptosEconomicos, 0)
        Me.Controls.SetChildIndex(Me.textboxEntidad, 0)
        Me.Controls.SetChildIndex(Me.labelEntidad, 0)
        Me.Controls.SetChildIndex(Me.textboxNombre, 0)
        Me.Controls.SetChildIndex(Me.labelNombre, 0)
        Me.groupboxConceptosEconomicos.ResumeLayout(False)
        CType(Me.GridResumen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridConceptos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
