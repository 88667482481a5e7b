<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
 Partial Class FormColaTrabajoEstados
    Inherits Gui.Forms.WinForm

#Region " Código generado por el Diseñador de Windows Forms "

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

    Public WithEvents GridColaSellado As Gui.Forms.WinDataGrid
    Friend WithEvents labelEstadoDocumentoInsertar As Gui.Forms.WinLabel
    Friend WithEvents LabelFechaFinal As Gui.Forms.WinLabel
    Friend WithEvents LabelFechaInicial As Gui.Forms.WinLabel
    Friend WithEvents WinDateTimePickerFechaEntradaII As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinDateTimePickerFechaEntradaI As Gui.Forms.WinDateTimePicker
    Friend WithEvents comboEstadosDocumento As Gui.Forms.WinComboBox
    Public WithEvents TextoBoxRegistros As Gui.Forms.WinTextBox
    Friend WithEvents Labelnumeroregistros As Gui.Forms.WinLabel

    'Form requerido por el Diseñador de Windows Forms
    'se puede modificar utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim TableStyle As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridColaSellado = New Gui.Forms.WinDataGrid
        Me.comboEstadosDocumento = New Gui.Forms.WinComboBox
        Me.labelEstadoDocumentoInsertar = New Gui.Forms.WinLabel
        Me.LabelFechaFinal = New Gui.Forms.WinLabel
        Me.LabelFechaInicial = New Gui.Forms.WinLabel
        Me.WinDateTimePickerFechaEntradaII = New Gui.Forms.WinDateTimePicker
        Me.WinDateTimePickerFechaEntradaI = New Gui.Forms.WinDateTimePicker
        Me.TextoBoxRegistros = New Gui.Forms.WinTextBox
        Me.Labelnumeroregistros = New Gui.Forms.WinLabel
        CType(Me.GridColaSellado, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridColaSellado
        '
        Me.GridColaSellado.AllowDragSelectedCols = True
        Me.GridColaSellado.AllowResizeToFit = False
        Me.GridColaSellado.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridColaSellado.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GridColaSellado.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridColaSellado.EnableAddNew = False
        Me.GridColaSellado.EnableEdit = False
        Me.GridColaSellado.EnableRemove = False
        Me.GridColaSellado.ExtendedTextColumns = CType(Nothing, Boolean())
        Me.GridColaSellado.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridColaSellado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridColaSellado.Location = New System.Drawing.Point(8, 80)
        Me.GridColaSellado.Name = "GridColaSellado"
        Me.GridColaSellado.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridColaSellado.ResourceKeyForTooltip = Nothing
        Me.GridColaSellado.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideSelect
        Me.GridColaSellado.ShowHandCursor = False
        Me.GridColaSellado.ShowPopUpForText = False
        Me.GridColaSellado.Size = New System.Drawing.Size(776, 282)
        Me.GridColaSellado.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridColaSellado.TabIndex = 1
        TableStyle.CheckBoxOptions.CheckedValue = "1"
        TableStyle.CheckBoxOptions.UncheckedValue = "0"
        TableStyle.Font.Bold = False
        TableStyle.Font.Facename = "Tahoma"
        TableStyle.Font.Italic = False
        TableStyle.Font.Size = 8.0!
        TableStyle.Font.Strikeout = False
        TableStyle.Font.Underline = False
        Me.GridColaSellado.TableStyle = TableStyle
        Me.GridColaSellado.ThemesEnabled = True
        '
        'comboEstadosDocumento
        '
        Me.comboEstadosDocumento.AllowChangeColor = False
        Me.comboEstadosDocumento.AutoComplete = True
        Me.comboEstadosDocumento.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboEstadosDocumento.DisplayMember = Nothing
        Me.comboEstadosDocumento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboEstadosDocumento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboEstadosDocumento.Location = New System.Drawing.Point(288, 16)
        Me.comboEstadosDocumento.Name = "comboEstadosDocumento"
        Me.comboEstadosDocumento.ResourceKeyForTooltip = Nothing
        Me.comboEstadosDocumento.Size = New System.Drawing.Size(200, 24)
        Me.comboEstadosDocumento.TabIndex = 5
        Me.comboEstadosDocumento.ValueMember = Nothing
        '
        'labelEstadoDocumentoInsertar
        '
        Me.labelEstadoDocumentoInsertar.AllowChangeColor = False
        Me.labelEstadoDocumentoInsertar.BackColor = System.Drawing.SystemColors.Window
        Me.labelEstadoDocumentoInsertar.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEstadoDocumentoInsertar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEstadoDocumentoInsertar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEstadoDocumentoInsertar.Location = New System.Drawing.Point(224, 16)
        Me.labelEstadoDocumentoInsertar.Multiline = True
        Me.labelEstadoDocumentoInsertar.Name = "labelEstadoDocumentoInsertar"
        Me.labelEstadoDocumentoInsertar.ReadOnly = True
        Me.labelEstadoDocumentoInsertar.ResourceKeyForTooltip = Nothing
        Me.labelEstadoDocumentoInsertar.Size = New System.Drawing.Size(64, 24)
        Me.labelEstadoDocumentoInsertar.TabIndex = 248
        Me.labelEstadoDocumentoInsertar.TabStop = False
        Me.labelEstadoDocumentoInsertar.Text = "Estado:"
        '
        'LabelFechaFinal
        '
        Me.LabelFechaFinal.AllowChangeColor = False
        Me.LabelFechaFinal.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaFinal.Location = New System.Drawing.Point(8, 48)
        Me.LabelFechaFinal.Multiline = True
        Me.LabelFechaFinal.Name = "LabelFechaFinal"
        Me.LabelFechaFinal.ReadOnly = True
        Me.LabelFechaFinal.ResourceKeyForTooltip = Nothing
        Me.LabelFechaFinal.Size = New System.Drawing.Size(80, 20)
        Me.LabelFechaFinal.TabIndex = 252
        Me.LabelFechaFinal.TabStop = False
        Me.LabelFechaFinal.Text = "Fecha Final"
        '
        'LabelFechaInicial
        '
        Me.LabelFechaInicial.AllowChangeColor = False
        Me.LabelFechaInicial.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaInicial.Location = New System.Drawing.Point(8, 16)
        Me.LabelFechaInicial.Multiline = True
        Me.LabelFechaInicial.Name = "LabelFechaInicial"
        Me.LabelFechaInicial.ReadOnly = True
        Me.LabelFechaInicial.ResourceKeyForTooltip = Nothing
        Me.LabelFechaInicial.Size = New System.Drawing.Size(80, 20)
        Me.LabelFechaInicial.TabIndex = 251
        Me.LabelFechaInicial.TabStop = False
        Me.LabelFechaInicial.Text = "Fecha Inicial"
        '
        'WinDateTimePickerFechaEntradaII
        '
        Me.WinDateTimePickerFechaEntradaII.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaII.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaEntradaII.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaII.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaEntradaII.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFechaEntradaII.Location = New System.Drawing.Point(88, 48)
        Me.WinDateTimePickerFechaEntradaII.Name = "WinDateTimePickerFechaEntradaII"
        Me.WinDateTimePickerFechaEntradaII.ShowCheckBox = True
        Me.WinDateTimePickerFechaEntradaII.Size = New System.Drawing.Size(112, 24)
        Me.WinDateTimePickerFechaEntradaII.TabIndex = 250
        '
        'WinDateTimePickerFechaEntradaI
        '
        Me.WinDateTimePickerFechaEntradaI.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaI.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaEntradaI.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaI.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaEntradaI.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFechaEntradaI.Location = New System.Drawing.Point(88, 16)
        Me.WinDateTimePickerFechaEntradaI.Name = "WinDateTimePickerFechaEntradaI"
        Me.WinDateTimePickerFechaEntradaI.ShowCheckBox = True
        Me.WinDateTimePickerFechaEntradaI.Size = New System.Drawing.Size(112, 24)
        Me.WinDateTimePickerFechaEntradaI.TabIndex = 249
        '
        'TextoBoxRegistros
        '
        Me.TextoBoxRegistros.AllowChangeColor = False
        Me.TextoBoxRegistros.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextoBoxRegistros.DecimalNumber = 0
        Me.TextoBoxRegistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextoBoxRegistros.Location = New System.Drawing.Point(728, 48)
        Me.TextoBoxRegistros.MaxLength = 250
        Me.TextoBoxRegistros.Name = "TextoBoxRegistros"
        Me.TextoBoxRegistros.NumberOfDecimalDigits = 2
        Me.TextoBoxRegistros.ResourceKeyForTooltip = Nothing
        Me.TextoBoxRegistros.Size = New System.Drawing.Size(56, 24)
        Me.TextoBoxRegistros.StoreDecimalNumber = False
        Me.TextoBoxRegistros.TabIndex = 281
        '
        'Labelnumeroregistros
        '
        Me.Labelnumeroregistros.AllowChangeColor = False
        Me.Labelnumeroregistros.BackColor = System.Drawing.SystemColors.Window
        Me.Labelnumeroregistros.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labelnumeroregistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labelnumeroregistros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labelnumeroregistros.Location = New System.Drawing.Point(584, 48)
        Me.Labelnumeroregistros.Multiline = True
        Me.Labelnumeroregistros.Name = "Labelnumeroregistros"
        Me.Labelnumeroregistros.ReadOnly = True
        Me.Labelnumeroregistros.ResourceKeyForTooltip = Nothing
        Me.Labelnumeroregistros.Size = New System.Drawing.Size(144, 20)
        Me.Labelnumeroregistros.TabIndex = 280
        Me.Labelnumeroregistros.TabStop = False
        Me.Labelnumeroregistros.Text = "Registros encontrados:"
        Me.Labelnumeroregistros.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'FormColaTrabajoEstados
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(816, 414)
        Me.ControlBox = False
        Me.Controls.Add(Me.TextoBoxRegistros)
        Me.Controls.Add(Me.Labelnumeroregistros)
        Me.Controls.Add(Me.LabelFechaFinal)
        Me.Controls.Add(Me.LabelFechaInicial)
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaII)
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaI)
        Me.Controls.Add(Me.labelEstadoDocumentoInsertar)
        Me.Controls.Add(Me.comboEstadosDocumento)
        Me.Controls.Add(Me.GridColaSellado)
        Me.Name = "FormColaTrabajoEstados"
        Me.Text = "Cola Sellado"
        Me.Controls.SetChildIndex(Me.GridColaSellado, 0)
        Me.Controls.SetChildIndex(Me.comboEstadosDocumento, 0)
        Me.Controls.SetChildIndex(Me.labelEstadoDocumentoInsertar, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaEntradaI, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaEntradaII, 0)
        Me.Controls.SetChildIndex(Me.LabelFechaInicial, 0)
        Me.Controls.SetChildIndex(Me.LabelFechaFinal, 0)
        Me.Controls.SetChildIndex(Me.Labelnumeroregistros, 0)
        Me.Controls.SetChildIndex(Me.TextoBoxRegistros, 0)
        CType(Me.GridColaSellado, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
