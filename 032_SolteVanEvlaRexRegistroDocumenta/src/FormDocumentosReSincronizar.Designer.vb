Option Strict Off
Option Explicit On

Partial Class FormDocumentosReSincronizar
#Region "Windows Form Designer generated code "
	'Form reemplaza a Dispose para limpiar la lista de componentes.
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
	Friend WithEvents GridDocumentosReSincronizar As Gui.Forms.WinDataGrid
    Friend WithEvents panelBotones As PanelRedondo
	Friend WithEvents buttonGuardar As Gui.Forms.WinButton
	Friend WithEvents buttonCancelar As Gui.Forms.WinButton
	Friend WithEvents WinLabelFecha As Gui.Forms.WinLabel
	Friend WithEvents WinDateTimePickerFecha As Gui.Forms.WinDateTimePicker
    Friend WithEvents buttonRefrescar As Gui.Forms.WinButton
    Friend WithEvents buttonResincro As Gui.Forms.WinButton
    Friend WithEvents buttonClonarFirmas As Gui.Forms.WinButton
	'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
	'Se puede modificar usando el Diseñador de Windows Forms.  
	'No lo modifique con el editor de código.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridDocumentosReSincronizar = New Gui.Forms.WinDataGrid
        Me.panelBotones = New PanelRedondo
        Me.buttonGuardar = New Gui.Forms.WinButton
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.WinLabelFecha = New Gui.Forms.WinLabel
        Me.WinDateTimePickerFecha = New Gui.Forms.WinDateTimePicker
        Me.buttonRefrescar = New Gui.Forms.WinButton
        Me.buttonResincro = New Gui.Forms.WinButton
        Me.buttonClonarFirmas = New Gui.Forms.WinButton
        CType(Me.GridDocumentosReSincronizar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridDocumentosReSincronizar
        '
        Me.GridDocumentosReSincronizar.AllowDragSelectedCols = True
        Me.GridDocumentosReSincronizar.AllowResizeToFit = False
        Me.GridDocumentosReSincronizar.AllowSelection = CType(207, Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.GridDocumentosReSincronizar.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridDocumentosReSincronizar.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridDocumentosReSincronizar.EnableEdit = False
        Me.GridDocumentosReSincronizar.ExtendedTextColumns = Nothing
        Me.GridDocumentosReSincronizar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridDocumentosReSincronizar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridDocumentosReSincronizar.Location = New System.Drawing.Point(16, 40)
        Me.GridDocumentosReSincronizar.Name = "GridDocumentosReSincronizar"
        Me.GridDocumentosReSincronizar.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridDocumentosReSincronizar.ResourceKeyForTooltip = Nothing
        Me.GridDocumentosReSincronizar.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridDocumentosReSincronizar.ShowHandCursor = False
        Me.GridDocumentosReSincronizar.ShowPopUpForText = False
        Me.GridDocumentosReSincronizar.Size = New System.Drawing.Size(744, 552)
        Me.GridDocumentosReSincronizar.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridDocumentosReSincronizar.TabIndex = 10
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridDocumentosReSincronizar.TableStyle = GridStyleInfo1
        Me.GridDocumentosReSincronizar.ThemesEnabled = True
        '
        'panelBotones
        '
        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonGuardar)
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(568, 600)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(180, 41)
        Me.panelBotones.TabIndex = 23
        '
        'buttonGuardar
        '
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(8, 8)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(77, 24)
        Me.buttonGuardar.TabIndex = 19
        Me.buttonGuardar.Text = "Guardar"
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(92, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(77, 24)
        Me.buttonCancelar.TabIndex = 20
        Me.buttonCancelar.Text = "Cancelar"
        '
        'WinLabelFecha
        '
        Me.WinLabelFecha.AllowChangeColor = False
        Me.WinLabelFecha.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelFecha.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelFecha.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelFecha.Location = New System.Drawing.Point(16, 8)
        Me.WinLabelFecha.Multiline = True
        Me.WinLabelFecha.Name = "WinLabelFecha"
        Me.WinLabelFecha.ReadOnly = True
        Me.WinLabelFecha.ResourceKeyForTooltip = Nothing
        Me.WinLabelFecha.Size = New System.Drawing.Size(232, 20)
        Me.WinLabelFecha.TabIndex = 24
        Me.WinLabelFecha.TabStop = False
        Me.WinLabelFecha.Text = "Documentos Resincronizados desde"
        '
        'WinDateTimePickerFecha
        '
        Me.WinDateTimePickerFecha.AllowChangeColor = False
        Me.WinDateTimePickerFecha.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFecha.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFecha.Location = New System.Drawing.Point(248, 8)
        Me.WinDateTimePickerFecha.Name = "WinDateTimePickerFecha"
        Me.WinDateTimePickerFecha.Size = New System.Drawing.Size(96, 24)
        Me.WinDateTimePickerFecha.TabIndex = 25
        '
        'buttonRefrescar
        '
        Me.buttonRefrescar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonRefrescar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonRefrescar.Location = New System.Drawing.Point(176, 608)
        Me.buttonRefrescar.Name = "buttonRefrescar"
        Me.buttonRefrescar.ResourceKeyForBgImage = Nothing
        Me.buttonRefrescar.ResourceKeyForTooltip = Nothing
        Me.buttonRefrescar.Size = New System.Drawing.Size(77, 24)
        Me.buttonRefrescar.TabIndex = 26
        Me.buttonRefrescar.Text = "Refrescar"
        '
        'buttonResincro
        '
        Me.buttonResincro.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonResincro.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonResincro.Location = New System.Drawing.Point(24, 608)
        Me.buttonResincro.Name = "buttonResincro"
        Me.buttonResincro.ResourceKeyForBgImage = Nothing
        Me.buttonResincro.ResourceKeyForTooltip = Nothing
        Me.buttonResincro.Size = New System.Drawing.Size(144, 24)
        Me.buttonResincro.TabIndex = 27
        Me.buttonResincro.Text = "Marcar para resincro"
        '
        'buttonClonarFirmas
        '
        Me.buttonClonarFirmas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonClonarFirmas.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonClonarFirmas.Location = New System.Drawing.Point(264, 608)
        Me.buttonClonarFirmas.Name = "buttonClonarFirmas"
        Me.buttonClonarFirmas.ResourceKeyForBgImage = Nothing
        Me.buttonClonarFirmas.ResourceKeyForTooltip = Nothing
        Me.buttonClonarFirmas.Size = New System.Drawing.Size(144, 24)
        Me.buttonClonarFirmas.TabIndex = 28
        Me.buttonClonarFirmas.Text = "Clonar Firmas"
        Me.buttonClonarFirmas.Visible = False
        '
        'FormDocumentosReSincronizar
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(776, 646)
        Me.Controls.Add(Me.buttonClonarFirmas)
        Me.Controls.Add(Me.buttonResincro)
        Me.Controls.Add(Me.buttonRefrescar)
        Me.Controls.Add(Me.WinDateTimePickerFecha)
        Me.Controls.Add(Me.WinLabelFecha)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.GridDocumentosReSincronizar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDocumentosReSincronizar"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Documentos ReSincronizar"
        Me.Controls.SetChildIndex(Me.GridDocumentosReSincronizar, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.WinLabelFecha, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFecha, 0)
        Me.Controls.SetChildIndex(Me.buttonRefrescar, 0)
        Me.Controls.SetChildIndex(Me.buttonResincro, 0)
        Me.Controls.SetChildIndex(Me.buttonClonarFirmas, 0)
        CType(Me.GridDocumentosReSincronizar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
