Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid

Partial Public Class FormSeleccionElementos

    Friend WithEvents panelBotones As New PanelRedondo
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonAceptar As Gui.Forms.WinButton
    Public WithEvents GridElementos As Gui.Forms.WinDataGrid
    Friend WithEvents labelTexto As Gui.Forms.WinLabel

#Region " FIXED CODE BY VB.NET FORM HANDLER. DO NOT TOUCH!"
    'El formulario sobreescribe el método Dispose para limpiar la lista de componentes.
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

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridStyleInfo2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridElementos = New Gui.Forms.WinDataGrid
        Me.panelBotones = New PanelRedondo
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.labelTexto = New Gui.Forms.WinLabel
        CType(Me.GridElementos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridElementos
        '
        Me.GridElementos.AllowDragSelectedCols = True
        Me.GridElementos.AllowResizeToFit = False
        Me.GridElementos.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridElementos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GridElementos.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridElementos.EnableAddNew = False
        Me.GridElementos.EnableEdit = False
        Me.GridElementos.EnableRemove = False
        Me.GridElementos.ExtendedTextColumns = Nothing
        Me.GridElementos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GridElementos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridElementos.Location = New System.Drawing.Point(16, 72)
        Me.GridElementos.Name = "GridElementos"
        Me.GridElementos.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridElementos.ResourceKeyForTooltip = Nothing
        Me.GridElementos.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridElementos.ShowHandCursor = False
        Me.GridElementos.ShowPopUpForText = False
        Me.GridElementos.Size = New System.Drawing.Size(549, 273)
        Me.GridElementos.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridElementos.TabIndex = 3
        GridStyleInfo2.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo2.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo2.Font.Bold = False
        GridStyleInfo2.Font.Facename = "Tahoma"
        GridStyleInfo2.Font.Italic = False
        GridStyleInfo2.Font.Size = 10.0!
        GridStyleInfo2.Font.Strikeout = False
        GridStyleInfo2.Font.Underline = False
        Me.GridElementos.TableStyle = GridStyleInfo2
        Me.GridElementos.ThemesEnabled = True
        '
        'panelBotones
        '
        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Controls.Add(Me.buttonAceptar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(341, 351)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(168, 38)
        Me.panelBotones.TabIndex = 0
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(88, 7)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(73, 24)
        Me.buttonCancelar.TabIndex = 1
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonAceptar
        '
        Me.buttonAceptar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAceptar.Location = New System.Drawing.Point(7, 7)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.ResourceKeyForBgImage = Nothing
        Me.buttonAceptar.ResourceKeyForTooltip = Nothing
        Me.buttonAceptar.Size = New System.Drawing.Size(73, 24)
        Me.buttonAceptar.TabIndex = 0
        Me.buttonAceptar.Text = "Aceptar"
        '
        'labelTexto
        '
        Me.labelTexto.AllowChangeColor = False
        Me.labelTexto.BackColor = System.Drawing.SystemColors.Window
        Me.labelTexto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTexto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTexto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTexto.Location = New System.Drawing.Point(16, 16)
        Me.labelTexto.Multiline = True
        Me.labelTexto.Name = "labelTexto"
        Me.labelTexto.ReadOnly = True
        Me.labelTexto.ResourceKeyForTooltip = Nothing
        Me.labelTexto.Size = New System.Drawing.Size(728, 48)
        Me.labelTexto.TabIndex = 2
        Me.labelTexto.TabStop = False
        '
        'FormSeleccionElementos
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(581, 417)
        Me.ControlBox = False
        Me.Controls.Add(Me.labelTexto)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.GridElementos)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSeleccionElementos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Seleccion Elementos"
        Me.Controls.SetChildIndex(Me.GridElementos, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.labelTexto, 0)
        CType(Me.GridElementos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
