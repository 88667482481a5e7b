Imports Gui.Forms
Imports Gui


Partial Public Class FormColaTramitacionCFO

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Public WithEvents GridColaVisados As WinDataGrid
    Friend WithEvents WinDateTimePickerFechaEntradaI As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinDateTimePickerFechaEntradaII As Gui.Forms.WinDateTimePicker
    Friend WithEvents LabelFechaInicial As Gui.Forms.WinLabel
    Friend WithEvents LabelFechaFinal As Gui.Forms.WinLabel
    Friend WithEvents WinLabelFechaEntrada As Gui.Forms.WinLabel
    Public WithEvents TextoBoxRegistros As Gui.Forms.WinTextBox
    Friend WithEvents Labelnumeroregistros As Gui.Forms.WinLabel

    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridStyleInfo4 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridColaVisados = New Gui.Forms.WinDataGrid
        Me.WinDateTimePickerFechaEntradaI = New Gui.Forms.WinDateTimePicker
        Me.WinDateTimePickerFechaEntradaII = New Gui.Forms.WinDateTimePicker
        Me.LabelFechaInicial = New Gui.Forms.WinLabel
        Me.LabelFechaFinal = New Gui.Forms.WinLabel
        Me.WinLabelFechaEntrada = New Gui.Forms.WinLabel
        Me.TextoBoxRegistros = New Gui.Forms.WinTextBox
        Me.Labelnumeroregistros = New Gui.Forms.WinLabel
        CType(Me.GridColaVisados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridColaVisados
        '
        Me.GridColaVisados.AllowDragSelectedCols = True
        Me.GridColaVisados.AllowResizeToFit = False
        Me.GridColaVisados.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridColaVisados.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GridColaVisados.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridColaVisados.EnableAddNew = False
        Me.GridColaVisados.EnableEdit = False
        Me.GridColaVisados.EnableRemove = False
        Me.GridColaVisados.ExtendedTextColumns = Nothing
        Me.GridColaVisados.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridColaVisados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridColaVisados.Location = New System.Drawing.Point(8, 48)
        Me.GridColaVisados.Name = "GridColaVisados"
        Me.GridColaVisados.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridColaVisados.ResourceKeyForTooltip = Nothing
        Me.GridColaVisados.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridColaVisados.ShowHandCursor = False
        Me.GridColaVisados.ShowPopUpForText = False
        Me.GridColaVisados.Size = New System.Drawing.Size(760, 322)
        Me.GridColaVisados.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridColaVisados.TabIndex = 1
        GridStyleInfo4.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo4.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo4.Font.Bold = False
        GridStyleInfo4.Font.Facename = "Tahoma"
        GridStyleInfo4.Font.Italic = False
        GridStyleInfo4.Font.Size = 8.0!
        GridStyleInfo4.Font.Strikeout = False
        GridStyleInfo4.Font.Underline = False
        Me.GridColaVisados.TableStyle = GridStyleInfo4
        Me.GridColaVisados.ThemesEnabled = True
        '
        'WinDateTimePickerFechaEntradaI
        '
        Me.WinDateTimePickerFechaEntradaI.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaI.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaEntradaI.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaI.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaEntradaI.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFechaEntradaI.Location = New System.Drawing.Point(264, 16)
        Me.WinDateTimePickerFechaEntradaI.Name = "WinDateTimePickerFechaEntradaI"
        Me.WinDateTimePickerFechaEntradaI.Size = New System.Drawing.Size(96, 24)
        Me.WinDateTimePickerFechaEntradaI.TabIndex = 8
        '
        'WinDateTimePickerFechaEntradaII
        '
        Me.WinDateTimePickerFechaEntradaII.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaII.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaEntradaII.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaII.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaEntradaII.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFechaEntradaII.Location = New System.Drawing.Point(424, 16)
        Me.WinDateTimePickerFechaEntradaII.Name = "WinDateTimePickerFechaEntradaII"
        Me.WinDateTimePickerFechaEntradaII.Size = New System.Drawing.Size(96, 24)
        Me.WinDateTimePickerFechaEntradaII.TabIndex = 9
        '
        'LabelFechaInicial
        '
        Me.LabelFechaInicial.AllowChangeColor = False
        Me.LabelFechaInicial.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaInicial.Location = New System.Drawing.Point(208, 16)
        Me.LabelFechaInicial.Multiline = True
        Me.LabelFechaInicial.Name = "LabelFechaInicial"
        Me.LabelFechaInicial.ReadOnly = True
        Me.LabelFechaInicial.ResourceKeyForTooltip = Nothing
        Me.LabelFechaInicial.Size = New System.Drawing.Size(56, 20)
        Me.LabelFechaInicial.TabIndex = 10
        Me.LabelFechaInicial.TabStop = False
        Me.LabelFechaInicial.Text = "D. Inicial"
        Me.LabelFechaInicial.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabelFechaFinal
        '
        Me.LabelFechaFinal.AllowChangeColor = False
        Me.LabelFechaFinal.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaFinal.Location = New System.Drawing.Point(368, 16)
        Me.LabelFechaFinal.Multiline = True
        Me.LabelFechaFinal.Name = "LabelFechaFinal"
        Me.LabelFechaFinal.ReadOnly = True
        Me.LabelFechaFinal.ResourceKeyForTooltip = Nothing
        Me.LabelFechaFinal.Size = New System.Drawing.Size(56, 20)
        Me.LabelFechaFinal.TabIndex = 11
        Me.LabelFechaFinal.TabStop = False
        Me.LabelFechaFinal.Text = "D. Final"
        Me.LabelFechaFinal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'WinLabelFechaEntrada
        '
        Me.WinLabelFechaEntrada.AllowChangeColor = False
        Me.WinLabelFechaEntrada.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelFechaEntrada.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelFechaEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelFechaEntrada.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelFechaEntrada.Location = New System.Drawing.Point(8, 16)
        Me.WinLabelFechaEntrada.Multiline = True
        Me.WinLabelFechaEntrada.Name = "WinLabelFechaEntrada"
        Me.WinLabelFechaEntrada.ReadOnly = True
        Me.WinLabelFechaEntrada.ResourceKeyForTooltip = Nothing
        Me.WinLabelFechaEntrada.Size = New System.Drawing.Size(192, 20)
        Me.WinLabelFechaEntrada.TabIndex = 12
        Me.WinLabelFechaEntrada.TabStop = False
        Me.WinLabelFechaEntrada.Text = "Documentos con Entrada entre:"
        '
        'TextoBoxRegistros
        '
        Me.TextoBoxRegistros.AllowChangeColor = False
        Me.TextoBoxRegistros.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextoBoxRegistros.DecimalNumber = 0.0R
        Me.TextoBoxRegistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextoBoxRegistros.Location = New System.Drawing.Point(680, 16)
        Me.TextoBoxRegistros.MaxLength = 250
        Me.TextoBoxRegistros.Name = "TextoBoxRegistros"
        Me.TextoBoxRegistros.NumberOfDecimalDigits = 2
        Me.TextoBoxRegistros.ResourceKeyForTooltip = Nothing
        Me.TextoBoxRegistros.Size = New System.Drawing.Size(56, 24)
        Me.TextoBoxRegistros.StoreDecimalNumber = False
        Me.TextoBoxRegistros.TabIndex = 258
        '
        'Labelnumeroregistros
        '
        Me.Labelnumeroregistros.AllowChangeColor = False
        Me.Labelnumeroregistros.BackColor = System.Drawing.SystemColors.Window
        Me.Labelnumeroregistros.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labelnumeroregistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labelnumeroregistros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labelnumeroregistros.Location = New System.Drawing.Point(536, 16)
        Me.Labelnumeroregistros.Multiline = True
        Me.Labelnumeroregistros.Name = "Labelnumeroregistros"
        Me.Labelnumeroregistros.ReadOnly = True
        Me.Labelnumeroregistros.ResourceKeyForTooltip = Nothing
        Me.Labelnumeroregistros.Size = New System.Drawing.Size(144, 20)
        Me.Labelnumeroregistros.TabIndex = 257
        Me.Labelnumeroregistros.TabStop = False
        Me.Labelnumeroregistros.Text = "Registros encontrados:"
        Me.Labelnumeroregistros.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'FormColaTramitacionCFO
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(800, 414)
        Me.ControlBox = False
        Me.Controls.Add(Me.TextoBoxRegistros)
        Me.Controls.Add(Me.Labelnumeroregistros)
        Me.Controls.Add(Me.WinLabelFechaEntrada)
        Me.Controls.Add(Me.LabelFechaFinal)
        Me.Controls.Add(Me.LabelFechaInicial)
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaII)
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaI)
        Me.Controls.Add(Me.GridColaVisados)
        Me.Name = "FormColaTramitacionCFO"
        Me.Text = "Cola Visados"
        Me.Controls.SetChildIndex(Me.GridColaVisados, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaEntradaI, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaEntradaII, 0)
        Me.Controls.SetChildIndex(Me.LabelFechaInicial, 0)
        Me.Controls.SetChildIndex(Me.LabelFechaFinal, 0)
        Me.Controls.SetChildIndex(Me.WinLabelFechaEntrada, 0)
        Me.Controls.SetChildIndex(Me.Labelnumeroregistros, 0)
        Me.Controls.SetChildIndex(Me.TextoBoxRegistros, 0)
        CType(Me.GridColaVisados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
