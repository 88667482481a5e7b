Partial Public Class FormDocumentosTitulares

    'Form invalida a Dispose para limpiar la lista de componentes.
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

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms.  
    'No lo modifique utilizando el editor de código.
    Friend WithEvents GridDocumentosTitulares As Gui.Forms.WinDataGrid
    Friend WithEvents panelBotones As PanelRedondo
    Friend WithEvents buttonGuardar As Gui.Forms.WinButton
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonRefrescar As Gui.Forms.WinButton
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridDocumentosTitulares_TableStyle As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridDocumentosTitulares = New Gui.Forms.WinDataGrid
        Me.panelBotones = New PanelRedondo
        Me.buttonGuardar = New Gui.Forms.WinButton
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonRefrescar = New Gui.Forms.WinButton
        CType(Me.GridDocumentosTitulares, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridDocumentosTitulares
        '
        Me.GridDocumentosTitulares.AllowDragSelectedCols = True
        Me.GridDocumentosTitulares.AllowResizeToFit = False
        Me.GridDocumentosTitulares.AllowSelection = CType((((((Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Row Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Column) _
            Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Table) _
            Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Cell) _
            Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Keyboard) _
            Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.AlphaBlend), Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.GridDocumentosTitulares.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridDocumentosTitulares.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridDocumentosTitulares.EnableEdit = False
        Me.GridDocumentosTitulares.ExtendedTextColumns = Nothing
        Me.GridDocumentosTitulares.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridDocumentosTitulares.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridDocumentosTitulares.Location = New System.Drawing.Point(16, 16)
        Me.GridDocumentosTitulares.Name = "GridDocumentosTitulares"
        Me.GridDocumentosTitulares.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridDocumentosTitulares.ResourceKeyForTooltip = Nothing
        Me.GridDocumentosTitulares.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideFocus
        Me.GridDocumentosTitulares.ShowHandCursor = False
        Me.GridDocumentosTitulares.ShowPopUpForText = False
        Me.GridDocumentosTitulares.Size = New System.Drawing.Size(744, 392)
        Me.GridDocumentosTitulares.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridDocumentosTitulares.TabIndex = 10
        GridDocumentosTitulares_TableStyle.Font.Bold = False
        GridDocumentosTitulares_TableStyle.Font.Facename = "Tahoma"
        GridDocumentosTitulares_TableStyle.Font.Italic = False
        GridDocumentosTitulares_TableStyle.Font.Size = 8.0!
        GridDocumentosTitulares_TableStyle.Font.Strikeout = False
        GridDocumentosTitulares_TableStyle.Font.Underline = False
        Me.GridDocumentosTitulares.TableStyle = GridDocumentosTitulares_TableStyle
        Me.GridDocumentosTitulares.ThemesEnabled = True
        '
        'panelBotones
        '
        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonGuardar)
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(576, 424)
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
        'buttonRefrescar
        '
        Me.buttonRefrescar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonRefrescar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonRefrescar.Location = New System.Drawing.Point(24, 432)
        Me.buttonRefrescar.Name = "buttonRefrescar"
        Me.buttonRefrescar.ResourceKeyForBgImage = Nothing
        Me.buttonRefrescar.ResourceKeyForTooltip = Nothing
        Me.buttonRefrescar.Size = New System.Drawing.Size(77, 24)
        Me.buttonRefrescar.TabIndex = 24
        Me.buttonRefrescar.Text = "Refrescar"
        '
        'FormDocumentosTitulares
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(776, 478)
        Me.Controls.Add(Me.buttonRefrescar)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.GridDocumentosTitulares)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDocumentosTitulares"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Documentos Titulares"
        Me.Controls.SetChildIndex(Me.GridDocumentosTitulares, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.buttonRefrescar, 0)
        CType(Me.GridDocumentosTitulares, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
