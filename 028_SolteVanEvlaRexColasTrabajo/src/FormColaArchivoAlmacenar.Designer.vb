Partial Public Class FormColaArchivoAlmacenar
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Public WithEvents GridColaRetirado As Gui.Forms.WinDataGrid

    Friend WithEvents LabelFechaFinal As Gui.Forms.WinLabel
    Friend WithEvents LabelFechaInicial As Gui.Forms.WinLabel
    Friend WithEvents WinDateTimePickerFechaEntradaII As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinDateTimePickerFechaEntradaI As Gui.Forms.WinDateTimePicker
    Friend WithEvents LabelCol As Gui.Forms.WinLabel
    Friend WithEvents textboxColegiado As Gui.Forms.WinTextBox
    Public WithEvents TextoBoxRegistros As Gui.Forms.WinTextBox
    Friend WithEvents Labelnumeroregistros As Gui.Forms.WinLabel
    Friend WithEvents WinLabelFechaEntrada As Gui.Forms.WinLabel
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridColaRetirado = New Gui.Forms.WinDataGrid
        Me.LabelFechaFinal = New Gui.Forms.WinLabel
        Me.LabelFechaInicial = New Gui.Forms.WinLabel
        Me.WinDateTimePickerFechaEntradaII = New Gui.Forms.WinDateTimePicker
        Me.WinDateTimePickerFechaEntradaI = New Gui.Forms.WinDateTimePicker
        Me.LabelCol = New Gui.Forms.WinLabel
        Me.textboxColegiado = New Gui.Forms.WinTextBox
        Me.TextoBoxRegistros = New Gui.Forms.WinTextBox
        Me.Labelnumeroregistros = New Gui.Forms.WinLabel
        Me.WinLabelFechaEntrada = New Gui.Forms.WinLabel
        CType(Me.GridColaRetirado, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridColaRetirado
        '
        Me.GridColaRetirado.AllowDragSelectedCols = True
        Me.GridColaRetirado.AllowResizeToFit = False
        Me.GridColaRetirado.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridColaRetirado.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GridColaRetirado.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridColaRetirado.EnableAddNew = False
        Me.GridColaRetirado.EnableEdit = False
        Me.GridColaRetirado.EnableRemove = False
        Me.GridColaRetirado.ExtendedTextColumns = Nothing
        Me.GridColaRetirado.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridColaRetirado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridColaRetirado.Location = New System.Drawing.Point(8, 48)
        Me.GridColaRetirado.Name = "GridColaRetirado"
        Me.GridColaRetirado.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridColaRetirado.ResourceKeyForTooltip = Nothing
        Me.GridColaRetirado.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridColaRetirado.ShowHandCursor = False
        Me.GridColaRetirado.ShowPopUpForText = False
        Me.GridColaRetirado.Size = New System.Drawing.Size(776, 322)
        Me.GridColaRetirado.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridColaRetirado.TabIndex = 1
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridColaRetirado.TableStyle = GridStyleInfo1
        Me.GridColaRetirado.ThemesEnabled = True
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
        Me.LabelFechaFinal.TabIndex = 252
        Me.LabelFechaFinal.TabStop = False
        Me.LabelFechaFinal.Text = "D. Final"
        Me.LabelFechaFinal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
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
        Me.LabelFechaInicial.TabIndex = 251
        Me.LabelFechaInicial.TabStop = False
        Me.LabelFechaInicial.Text = "D. Inicial"
        Me.LabelFechaInicial.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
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
        Me.WinDateTimePickerFechaEntradaII.TabIndex = 250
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
        Me.WinDateTimePickerFechaEntradaI.TabIndex = 249
        '
        'LabelCol
        '
        Me.LabelCol.AllowChangeColor = False
        Me.LabelCol.BackColor = System.Drawing.SystemColors.Window
        Me.LabelCol.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelCol.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelCol.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelCol.Location = New System.Drawing.Point(656, 88)
        Me.LabelCol.Multiline = True
        Me.LabelCol.Name = "LabelCol"
        Me.LabelCol.ReadOnly = True
        Me.LabelCol.ResourceKeyForTooltip = Nothing
        Me.LabelCol.Size = New System.Drawing.Size(72, 24)
        Me.LabelCol.TabIndex = 277
        Me.LabelCol.TabStop = False
        Me.LabelCol.Text = "Col."
        Me.LabelCol.Visible = False
        '
        'textboxColegiado
        '
        Me.textboxColegiado.AllowChangeColor = False
        Me.textboxColegiado.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxColegiado.DecimalNumber = 0
        Me.textboxColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxColegiado.Location = New System.Drawing.Point(728, 88)
        Me.textboxColegiado.MaxLength = 5
        Me.textboxColegiado.Name = "textboxColegiado"
        Me.textboxColegiado.NumberOfDecimalDigits = 0
        Me.textboxColegiado.ResourceKeyForTooltip = Nothing
        Me.textboxColegiado.Size = New System.Drawing.Size(56, 24)
        Me.textboxColegiado.StoreDecimalNumber = False
        Me.textboxColegiado.TabIndex = 276
        Me.textboxColegiado.Visible = False
        '
        'TextoBoxRegistros
        '
        Me.TextoBoxRegistros.AllowChangeColor = False
        Me.TextoBoxRegistros.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextoBoxRegistros.DecimalNumber = 0
        Me.TextoBoxRegistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextoBoxRegistros.Location = New System.Drawing.Point(728, 16)
        Me.TextoBoxRegistros.MaxLength = 250
        Me.TextoBoxRegistros.Name = "TextoBoxRegistros"
        Me.TextoBoxRegistros.NumberOfDecimalDigits = 2
        Me.TextoBoxRegistros.ResourceKeyForTooltip = Nothing
        Me.TextoBoxRegistros.Size = New System.Drawing.Size(56, 24)
        Me.TextoBoxRegistros.StoreDecimalNumber = False
        Me.TextoBoxRegistros.TabIndex = 279
        '
        'Labelnumeroregistros
        '
        Me.Labelnumeroregistros.AllowChangeColor = False
        Me.Labelnumeroregistros.BackColor = System.Drawing.SystemColors.Window
        Me.Labelnumeroregistros.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labelnumeroregistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labelnumeroregistros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labelnumeroregistros.Location = New System.Drawing.Point(584, 16)
        Me.Labelnumeroregistros.Multiline = True
        Me.Labelnumeroregistros.Name = "Labelnumeroregistros"
        Me.Labelnumeroregistros.ReadOnly = True
        Me.Labelnumeroregistros.ResourceKeyForTooltip = Nothing
        Me.Labelnumeroregistros.Size = New System.Drawing.Size(144, 20)
        Me.Labelnumeroregistros.TabIndex = 278
        Me.Labelnumeroregistros.TabStop = False
        Me.Labelnumeroregistros.Text = "Registros encontrados:"
        Me.Labelnumeroregistros.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'WinLabelFechaEntrada
        '
        Me.WinLabelFechaEntrada.AllowChangeColor = False
        Me.WinLabelFechaEntrada.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelFechaEntrada.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelFechaEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelFechaEntrada.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelFechaEntrada.Location = New System.Drawing.Point(16, 16)
        Me.WinLabelFechaEntrada.Multiline = True
        Me.WinLabelFechaEntrada.Name = "WinLabelFechaEntrada"
        Me.WinLabelFechaEntrada.ReadOnly = True
        Me.WinLabelFechaEntrada.ResourceKeyForTooltip = Nothing
        Me.WinLabelFechaEntrada.Size = New System.Drawing.Size(192, 20)
        Me.WinLabelFechaEntrada.TabIndex = 280
        Me.WinLabelFechaEntrada.TabStop = False
        Me.WinLabelFechaEntrada.Text = "Documentos con Entrada entre:"
        '
        'FormColaArchivoAlmacenar
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(816, 414)
        Me.ControlBox = False
        Me.Controls.Add(Me.WinLabelFechaEntrada)
        Me.Controls.Add(Me.TextoBoxRegistros)
        Me.Controls.Add(Me.Labelnumeroregistros)
        Me.Controls.Add(Me.LabelCol)
        Me.Controls.Add(Me.textboxColegiado)
        Me.Controls.Add(Me.LabelFechaFinal)
        Me.Controls.Add(Me.LabelFechaInicial)
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaII)
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaI)
        Me.Controls.Add(Me.GridColaRetirado)
        Me.Name = "FormColaArchivoAlmacenar"
        Me.Text = "Cola Sellado"
        Me.Controls.SetChildIndex(Me.GridColaRetirado, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaEntradaI, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaEntradaII, 0)
        Me.Controls.SetChildIndex(Me.LabelFechaInicial, 0)
        Me.Controls.SetChildIndex(Me.LabelFechaFinal, 0)
        Me.Controls.SetChildIndex(Me.textboxColegiado, 0)
        Me.Controls.SetChildIndex(Me.LabelCol, 0)
        Me.Controls.SetChildIndex(Me.Labelnumeroregistros, 0)
        Me.Controls.SetChildIndex(Me.TextoBoxRegistros, 0)
        Me.Controls.SetChildIndex(Me.WinLabelFechaEntrada, 0)
        CType(Me.GridColaRetirado, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
