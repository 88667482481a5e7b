Option Explicit On 

Imports Generic.Resources
Imports Gui.Forms
Imports Gui
Imports System.Drawing.Color
Partial Class FormAvisosHistorico
    Inherits WinForm

    Friend WithEvents WinDateTimePickerFechaAvisoHasta As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinLabelA As Gui.Forms.WinLabel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents WinLabelSerie As Gui.Forms.WinLabel
    Friend WithEvents WinLabelFecha As Gui.Forms.WinLabel
    Friend WithEvents WinComboBoxSerie As Gui.Forms.WinComboBox
    Public WithEvents WinComboBoxCanal As Gui.Forms.WinComboBox
    Friend WithEvents WinLabelEntidad As Gui.Forms.WinLabel
    Friend WithEvents WinLabelUsuarioOrigen As Gui.Forms.WinLabel
    Friend WithEvents WinLabelCanal As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxUsuarioOrigen As Gui.Forms.WinTextBox
    Friend WithEvents WinTextBoxEntidad As Gui.Forms.WinTextBox
    Friend WithEvents WinDateTimePickerFechaAviso As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinDataGridAvisosHistorico As Gui.Forms.WinDataGrid

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.WinComboBoxSerie = New Gui.Forms.WinComboBox
        Me.WinComboBoxCanal = New Gui.Forms.WinComboBox
        Me.WinLabelEntidad = New Gui.Forms.WinLabel
        Me.WinLabelUsuarioOrigen = New Gui.Forms.WinLabel
        Me.WinLabelCanal = New Gui.Forms.WinLabel
        Me.WinLabelSerie = New Gui.Forms.WinLabel
        Me.WinLabelFecha = New Gui.Forms.WinLabel
        Me.WinTextBoxUsuarioOrigen = New Gui.Forms.WinTextBox
        Me.WinTextBoxEntidad = New Gui.Forms.WinTextBox
        Me.WinDateTimePickerFechaAviso = New Gui.Forms.WinDateTimePicker
        Me.WinDataGridAvisosHistorico = New Gui.Forms.WinDataGrid
        Me.WinDateTimePickerFechaAvisoHasta = New Gui.Forms.WinDateTimePicker
        Me.WinLabelA = New Gui.Forms.WinLabel
        CType(Me.WinDataGridAvisosHistorico, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WinComboBoxSerie
        '
        Me.WinComboBoxSerie.AllowChangeColor = False
        Me.WinComboBoxSerie.AutoComplete = False
        Me.WinComboBoxSerie.CurrentEditionMode = Gui.EditionModes.None
        Me.WinComboBoxSerie.DisplayMember = Nothing
        Me.WinComboBoxSerie.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxSerie.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxSerie.Location = New System.Drawing.Point(120, 64)
        Me.WinComboBoxSerie.Name = "WinComboBoxSerie"
        Me.WinComboBoxSerie.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxSerie.Size = New System.Drawing.Size(256, 24)
        Me.WinComboBoxSerie.TabIndex = 2
        Me.WinComboBoxSerie.ValueMember = Nothing
        '
        'WinComboBoxCanal
        '
        Me.WinComboBoxCanal.AllowChangeColor = False
        Me.WinComboBoxCanal.AutoComplete = False
        Me.WinComboBoxCanal.CurrentEditionMode = Gui.EditionModes.None
        Me.WinComboBoxCanal.DisplayMember = Nothing
        Me.WinComboBoxCanal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxCanal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxCanal.Location = New System.Drawing.Point(120, 88)
        Me.WinComboBoxCanal.Name = "WinComboBoxCanal"
        Me.WinComboBoxCanal.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxCanal.Size = New System.Drawing.Size(256, 24)
        Me.WinComboBoxCanal.TabIndex = 3
        Me.WinComboBoxCanal.ValueMember = Nothing
        '
        'WinLabelEntidad
        '
        Me.WinLabelEntidad.AllowChangeColor = False
        Me.WinLabelEntidad.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelEntidad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelEntidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelEntidad.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelEntidad.Location = New System.Drawing.Point(10, 40)
        Me.WinLabelEntidad.Multiline = True
        Me.WinLabelEntidad.Name = "WinLabelEntidad"
        Me.WinLabelEntidad.ReadOnly = True
        Me.WinLabelEntidad.ResourceKeyForTooltip = Nothing
        Me.WinLabelEntidad.Size = New System.Drawing.Size(104, 20)
        Me.WinLabelEntidad.TabIndex = 4
        Me.WinLabelEntidad.TabStop = False
        Me.WinLabelEntidad.Text = "WinLabelEntidad"
        '
        'WinLabelUsuarioOrigen
        '
        Me.WinLabelUsuarioOrigen.AllowChangeColor = False
        Me.WinLabelUsuarioOrigen.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelUsuarioOrigen.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelUsuarioOrigen.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelUsuarioOrigen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelUsuarioOrigen.Location = New System.Drawing.Point(408, 16)
        Me.WinLabelUsuarioOrigen.Multiline = True
        Me.WinLabelUsuarioOrigen.Name = "WinLabelUsuarioOrigen"
        Me.WinLabelUsuarioOrigen.ReadOnly = True
        Me.WinLabelUsuarioOrigen.ResourceKeyForTooltip = Nothing
        Me.WinLabelUsuarioOrigen.Size = New System.Drawing.Size(104, 20)
        Me.WinLabelUsuarioOrigen.TabIndex = 5
        Me.WinLabelUsuarioOrigen.TabStop = False
        Me.WinLabelUsuarioOrigen.Text = "WinLabelUsuarioOrigen"
        Me.WinLabelUsuarioOrigen.Visible = False
        '
        'WinLabelCanal
        '
        Me.WinLabelCanal.AllowChangeColor = False
        Me.WinLabelCanal.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelCanal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelCanal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelCanal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelCanal.Location = New System.Drawing.Point(10, 88)
        Me.WinLabelCanal.Multiline = True
        Me.WinLabelCanal.Name = "WinLabelCanal"
        Me.WinLabelCanal.ReadOnly = True
        Me.WinLabelCanal.ResourceKeyForTooltip = Nothing
        Me.WinLabelCanal.Size = New System.Drawing.Size(96, 20)
        Me.WinLabelCanal.TabIndex = 6
        Me.WinLabelCanal.TabStop = False
        Me.WinLabelCanal.Text = "WinLabelCanal"
        '
        'WinLabelSerie
        '
        Me.WinLabelSerie.AllowChangeColor = False
        Me.WinLabelSerie.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelSerie.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelSerie.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelSerie.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelSerie.Location = New System.Drawing.Point(10, 64)
        Me.WinLabelSerie.Multiline = True
        Me.WinLabelSerie.Name = "WinLabelSerie"
        Me.WinLabelSerie.ReadOnly = True
        Me.WinLabelSerie.ResourceKeyForTooltip = Nothing
        Me.WinLabelSerie.Size = New System.Drawing.Size(100, 20)
        Me.WinLabelSerie.TabIndex = 7
        Me.WinLabelSerie.TabStop = False
        Me.WinLabelSerie.Text = "WinLabelSerie"
        '
        'WinLabelFecha
        '
        Me.WinLabelFecha.AllowChangeColor = False
        Me.WinLabelFecha.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelFecha.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelFecha.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelFecha.Location = New System.Drawing.Point(10, 16)
        Me.WinLabelFecha.Multiline = True
        Me.WinLabelFecha.Name = "WinLabelFecha"
        Me.WinLabelFecha.ReadOnly = True
        Me.WinLabelFecha.ResourceKeyForTooltip = Nothing
        Me.WinLabelFecha.Size = New System.Drawing.Size(100, 20)
        Me.WinLabelFecha.TabIndex = 8
        Me.WinLabelFecha.TabStop = False
        Me.WinLabelFecha.Text = "WinLabelFecha"
        '
        'WinTextBoxUsuarioOrigen
        '
        Me.WinTextBoxUsuarioOrigen.AllowChangeColor = False
        Me.WinTextBoxUsuarioOrigen.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxUsuarioOrigen.DecimalNumber = 0.0R
        Me.WinTextBoxUsuarioOrigen.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxUsuarioOrigen.Location = New System.Drawing.Point(512, 16)
        Me.WinTextBoxUsuarioOrigen.Name = "WinTextBoxUsuarioOrigen"
        Me.WinTextBoxUsuarioOrigen.NumberOfDecimalDigits = 2
        Me.WinTextBoxUsuarioOrigen.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxUsuarioOrigen.Size = New System.Drawing.Size(216, 24)
        Me.WinTextBoxUsuarioOrigen.StoreDecimalNumber = False
        Me.WinTextBoxUsuarioOrigen.TabIndex = 5
        Me.WinTextBoxUsuarioOrigen.Visible = False
        '
        'WinTextBoxEntidad
        '
        Me.WinTextBoxEntidad.AllowChangeColor = False
        Me.WinTextBoxEntidad.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxEntidad.DecimalNumber = 0.0R
        Me.WinTextBoxEntidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxEntidad.Location = New System.Drawing.Point(120, 40)
        Me.WinTextBoxEntidad.Name = "WinTextBoxEntidad"
        Me.WinTextBoxEntidad.NumberOfDecimalDigits = 2
        Me.WinTextBoxEntidad.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxEntidad.Size = New System.Drawing.Size(256, 24)
        Me.WinTextBoxEntidad.StoreDecimalNumber = False
        Me.WinTextBoxEntidad.TabIndex = 4
        '
        'WinDateTimePickerFechaAviso
        '
        Me.WinDateTimePickerFechaAviso.AllowChangeColor = False
        Me.WinDateTimePickerFechaAviso.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.WinDateTimePickerFechaAviso.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaAviso.CustomFormat = "dd/MM/yyyy"
        Me.WinDateTimePickerFechaAviso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaAviso.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.WinDateTimePickerFechaAviso.Location = New System.Drawing.Point(120, 16)
        Me.WinDateTimePickerFechaAviso.Name = "WinDateTimePickerFechaAviso"
        Me.WinDateTimePickerFechaAviso.ShowCheckBox = True
        Me.WinDateTimePickerFechaAviso.Size = New System.Drawing.Size(112, 24)
        Me.WinDateTimePickerFechaAviso.TabIndex = 1
        '
        'WinDataGridAvisosHistorico
        '
        Me.WinDataGridAvisosHistorico.AllowDragSelectedCols = True
        Me.WinDataGridAvisosHistorico.AllowResizeToFit = False
        Me.WinDataGridAvisosHistorico.AllowSelection = CType(207, Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.WinDataGridAvisosHistorico.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.WinDataGridAvisosHistorico.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.WinDataGridAvisosHistorico.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.WinDataGridAvisosHistorico.EnableAddNew = False
        Me.WinDataGridAvisosHistorico.ExtendedTextColumns = Nothing
        Me.WinDataGridAvisosHistorico.Font = CType(New System.Drawing.Font("Tahoma", 8.0!), System.Drawing.Font)
        Me.WinDataGridAvisosHistorico.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinDataGridAvisosHistorico.Location = New System.Drawing.Point(10, 120)
        Me.WinDataGridAvisosHistorico.Name = "WinDataGridAvisosHistorico"
        Me.WinDataGridAvisosHistorico.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.WinDataGridAvisosHistorico.ResourceKeyForTooltip = Nothing
        Me.WinDataGridAvisosHistorico.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.WinDataGridAvisosHistorico.ShowHandCursor = False
        Me.WinDataGridAvisosHistorico.ShowPopUpForText = False
        Me.WinDataGridAvisosHistorico.Size = New System.Drawing.Size(790, 212)
        Me.WinDataGridAvisosHistorico.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.WinDataGridAvisosHistorico.TabIndex = 1
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.WinDataGridAvisosHistorico.TableStyle = GridStyleInfo1
        Me.WinDataGridAvisosHistorico.ThemesEnabled = True
        '
        'WinDateTimePickerFechaAvisoHasta
        '
        Me.WinDateTimePickerFechaAvisoHasta.AllowChangeColor = False
        Me.WinDateTimePickerFechaAvisoHasta.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.WinDateTimePickerFechaAvisoHasta.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaAvisoHasta.CustomFormat = "dd/MM/yyyy"
        Me.WinDateTimePickerFechaAvisoHasta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaAvisoHasta.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.WinDateTimePickerFechaAvisoHasta.Location = New System.Drawing.Point(275, 15)
        Me.WinDateTimePickerFechaAvisoHasta.Name = "WinDateTimePickerFechaAvisoHasta"
        Me.WinDateTimePickerFechaAvisoHasta.Size = New System.Drawing.Size(101, 24)
        Me.WinDateTimePickerFechaAvisoHasta.TabIndex = 9
        '
        'WinLabelA
        '
        Me.WinLabelA.AllowChangeColor = False
        Me.WinLabelA.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelA.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelA.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelA.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelA.Location = New System.Drawing.Point(247, 19)
        Me.WinLabelA.Multiline = True
        Me.WinLabelA.Name = "WinLabelA"
        Me.WinLabelA.ReadOnly = True
        Me.WinLabelA.ResourceKeyForTooltip = Nothing
        Me.WinLabelA.Size = New System.Drawing.Size(11, 20)
        Me.WinLabelA.TabIndex = 10
        Me.WinLabelA.TabStop = False
        Me.WinLabelA.Text = "a"
        '
        'FormAvisosHistorico
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(848, 374)
        Me.Controls.Add(Me.WinLabelA)
        Me.Controls.Add(Me.WinDateTimePickerFechaAvisoHasta)
        Me.Controls.Add(Me.WinDataGridAvisosHistorico)
        Me.Controls.Add(Me.WinComboBoxSerie)
        Me.Controls.Add(Me.WinComboBoxCanal)
        Me.Controls.Add(Me.WinLabelEntidad)
        Me.Controls.Add(Me.WinLabelUsuarioOrigen)
        Me.Controls.Add(Me.WinLabelCanal)
        Me.Controls.Add(Me.WinLabelSerie)
        Me.Controls.Add(Me.WinLabelFecha)
        Me.Controls.Add(Me.WinTextBoxUsuarioOrigen)
        Me.Controls.Add(Me.WinTextBoxEntidad)
        Me.Controls.Add(Me.WinDateTimePickerFechaAviso)
        Me.Name = "FormAvisosHistorico"
        Me.Text = "FormAvisosHistorico"
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaAviso, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxEntidad, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxUsuarioOrigen, 0)
        Me.Controls.SetChildIndex(Me.WinLabelFecha, 0)
        Me.Controls.SetChildIndex(Me.WinLabelSerie, 0)
        Me.Controls.SetChildIndex(Me.WinLabelCanal, 0)
        Me.Controls.SetChildIndex(Me.WinLabelUsuarioOrigen, 0)
        Me.Controls.SetChildIndex(Me.WinLabelEntidad, 0)
        Me.Controls.SetChildIndex(Me.WinComboBoxCanal, 0)
        Me.Controls.SetChildIndex(Me.WinComboBoxSerie, 0)
        Me.Controls.SetChildIndex(Me.WinDataGridAvisosHistorico, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaAvisoHasta, 0)
        Me.Controls.SetChildIndex(Me.WinLabelA, 0)
        CType(Me.WinDataGridAvisosHistorico, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
