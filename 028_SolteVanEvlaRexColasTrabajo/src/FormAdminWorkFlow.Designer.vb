<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAdminWorkFlow
#Region "Código generado por el Diseñador de Windows Forms "
	Inherits Gui.Forms.WinForm
	
	'Form reemplaza a Dispose para limpiar la lista de componentes.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	
	'Requerido por el Diseñador de Windows Forms
	Private components As System.ComponentModel.IContainer
	Friend WithEvents WinRadioDocsEnProceso As Gui.Forms.WinRadioButton
	Friend WithEvents WinRadioDocsFueraDeProceso As Gui.Forms.WinRadioButton
	Friend WithEvents WinDataGridDocs As Gui.Forms.WinDataGrid
	Friend WithEvents LabelFechaFinal As Gui.Forms.WinLabel
	Friend WithEvents LabelFechaInicial As Gui.Forms.WinLabel
	Friend WithEvents WinDateTimePickerFechaEntradaII As Gui.Forms.WinDateTimePicker
	Friend WithEvents WinDateTimePickerFechaEntradaI As Gui.Forms.WinDateTimePicker
	'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
	'Puede modificarse usando el Diseñador de Windows Forms.
	'No lo modifique con el editor de código.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.WinRadioDocsEnProceso = New Gui.Forms.WinRadioButton
        Me.WinRadioDocsFueraDeProceso = New Gui.Forms.WinRadioButton
        Me.WinDataGridDocs = New Gui.Forms.WinDataGrid
        Me.LabelFechaFinal = New Gui.Forms.WinLabel
        Me.LabelFechaInicial = New Gui.Forms.WinLabel
        Me.WinDateTimePickerFechaEntradaII = New Gui.Forms.WinDateTimePicker
        Me.WinDateTimePickerFechaEntradaI = New Gui.Forms.WinDateTimePicker
        CType(Me.WinDataGridDocs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WinRadioDocsEnProceso
        '
        Me.WinRadioDocsEnProceso.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinRadioDocsEnProceso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRadioDocsEnProceso.Location = New System.Drawing.Point(24, 16)
        Me.WinRadioDocsEnProceso.Name = "WinRadioDocsEnProceso"
        Me.WinRadioDocsEnProceso.ResourceKeyForTooltip = Nothing
        Me.WinRadioDocsEnProceso.Size = New System.Drawing.Size(176, 24)
        Me.WinRadioDocsEnProceso.TabIndex = 1
        Me.WinRadioDocsEnProceso.Text = "WinRadioButton1"
        '
        'WinRadioDocsFueraDeProceso
        '
        Me.WinRadioDocsFueraDeProceso.Checked = True
        Me.WinRadioDocsFueraDeProceso.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinRadioDocsFueraDeProceso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRadioDocsFueraDeProceso.Location = New System.Drawing.Point(24, 48)
        Me.WinRadioDocsFueraDeProceso.Name = "WinRadioDocsFueraDeProceso"
        Me.WinRadioDocsFueraDeProceso.ResourceKeyForTooltip = Nothing
        Me.WinRadioDocsFueraDeProceso.Size = New System.Drawing.Size(168, 24)
        Me.WinRadioDocsFueraDeProceso.TabIndex = 2
        Me.WinRadioDocsFueraDeProceso.TabStop = True
        Me.WinRadioDocsFueraDeProceso.Text = "WinRadioButton2"
        '
        'WinDataGridDocs
        '
        Me.WinDataGridDocs.ActivateCurrentCellBehavior = CType(0, Syncfusion.Windows.Forms.Grid.GridCellActivateAction)
        Me.WinDataGridDocs.AllowDragSelectedCols = True
        Me.WinDataGridDocs.AllowResizeToFit = False
        Me.WinDataGridDocs.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.WinDataGridDocs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.WinDataGridDocs.BackColor = System.Drawing.Color.White
        Me.WinDataGridDocs.ControllerOptions = CType(115, Syncfusion.Windows.Forms.Grid.GridControllerOptions)
        Me.WinDataGridDocs.ExtendedTextColumns = Nothing
        Me.WinDataGridDocs.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDataGridDocs.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinDataGridDocs.Location = New System.Drawing.Point(16, 80)
        Me.WinDataGridDocs.Name = "WinDataGridDocs"
        Me.WinDataGridDocs.Properties.BackgroundColor = System.Drawing.Color.White
        Me.WinDataGridDocs.Properties.DisplayHorzLines = False
        Me.WinDataGridDocs.Properties.DisplayVertLines = False
        Me.WinDataGridDocs.ResourceKeyForTooltip = Nothing
        Me.WinDataGridDocs.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.WinDataGridDocs.ShowHandCursor = True
        Me.WinDataGridDocs.ShowPopUpForText = False
        Me.WinDataGridDocs.Size = New System.Drawing.Size(770, 386)
        Me.WinDataGridDocs.SortBehavior = CType(1, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.WinDataGridDocs.TabIndex = 6
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 10.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.WinDataGridDocs.TableStyle = GridStyleInfo1
        Me.WinDataGridDocs.ThemesEnabled = True
        '
        'LabelFechaFinal
        '
        Me.LabelFechaFinal.AllowChangeColor = False
        Me.LabelFechaFinal.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaFinal.Location = New System.Drawing.Point(408, 16)
        Me.LabelFechaFinal.Multiline = True
        Me.LabelFechaFinal.Name = "LabelFechaFinal"
        Me.LabelFechaFinal.ReadOnly = True
        Me.LabelFechaFinal.ResourceKeyForTooltip = Nothing
        Me.LabelFechaFinal.Size = New System.Drawing.Size(56, 20)
        Me.LabelFechaFinal.TabIndex = 15
        Me.LabelFechaFinal.TabStop = False
        '
        'LabelFechaInicial
        '
        Me.LabelFechaInicial.AllowChangeColor = False
        Me.LabelFechaInicial.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaInicial.Location = New System.Drawing.Point(224, 16)
        Me.LabelFechaInicial.Multiline = True
        Me.LabelFechaInicial.Name = "LabelFechaInicial"
        Me.LabelFechaInicial.ReadOnly = True
        Me.LabelFechaInicial.ResourceKeyForTooltip = Nothing
        Me.LabelFechaInicial.Size = New System.Drawing.Size(56, 20)
        Me.LabelFechaInicial.TabIndex = 14
        Me.LabelFechaInicial.TabStop = False
        '
        'WinDateTimePickerFechaEntradaII
        '
        Me.WinDateTimePickerFechaEntradaII.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaII.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaEntradaII.CurrentEditionMode = Gui.EditionModes.None
        Me.WinDateTimePickerFechaEntradaII.Enabled = False
        Me.WinDateTimePickerFechaEntradaII.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaEntradaII.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFechaEntradaII.Location = New System.Drawing.Point(472, 16)
        Me.WinDateTimePickerFechaEntradaII.Name = "WinDateTimePickerFechaEntradaII"
        Me.WinDateTimePickerFechaEntradaII.Size = New System.Drawing.Size(112, 24)
        Me.WinDateTimePickerFechaEntradaII.TabIndex = 13
        '
        'WinDateTimePickerFechaEntradaI
        '
        Me.WinDateTimePickerFechaEntradaI.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaI.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaEntradaI.CurrentEditionMode = Gui.EditionModes.None
        Me.WinDateTimePickerFechaEntradaI.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaEntradaI.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFechaEntradaI.Location = New System.Drawing.Point(288, 16)
        Me.WinDateTimePickerFechaEntradaI.Name = "WinDateTimePickerFechaEntradaI"
        Me.WinDateTimePickerFechaEntradaI.Size = New System.Drawing.Size(112, 24)
        Me.WinDateTimePickerFechaEntradaI.TabIndex = 12
        '
        'FormAdminWorkFlow
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(792, 510)
        Me.Controls.Add(Me.LabelFechaFinal)
        Me.Controls.Add(Me.LabelFechaInicial)
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaII)
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaI)
        Me.Controls.Add(Me.WinDataGridDocs)
        Me.Controls.Add(Me.WinRadioDocsFueraDeProceso)
        Me.Controls.Add(Me.WinRadioDocsEnProceso)
        Me.Name = "FormAdminWorkFlow"
        Me.Text = "FormAdminWorkFlow"
        Me.Controls.SetChildIndex(Me.WinRadioDocsEnProceso, 0)
        Me.Controls.SetChildIndex(Me.WinRadioDocsFueraDeProceso, 0)
        Me.Controls.SetChildIndex(Me.WinDataGridDocs, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaEntradaI, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaEntradaII, 0)
        Me.Controls.SetChildIndex(Me.LabelFechaInicial, 0)
        Me.Controls.SetChildIndex(Me.LabelFechaFinal, 0)
        CType(Me.WinDataGridDocs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

End Class
