Imports Gui.Forms

Partial Public Class FormResenas
    Inherits WinForm

#Region "Windows - Dispose añadido para liberar componentes"

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

#Region " Código generado por el Diseñador de Windows Forms "

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    Friend WithEvents panelBotones As PanelRedondo
    Friend WithEvents buttonGuardar As Gui.Forms.WinButton
    Friend WithEvents GridResenas As Gui.Forms.WinDataGrid
    Friend WithEvents labelResena As Gui.Forms.WinLabel
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim BaseStyle1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormResenas))
        Me.GridResenas = New Gui.Forms.WinDataGrid()
        Me.panelBotones = New SolteVan.EvlaRex.PanelRedondo()
        Me.buttonGuardar = New Gui.Forms.WinButton()
        Me.labelResena = New Gui.Forms.WinLabel()
        CType(Me.GridResenas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridResenas
        '
        Me.GridResenas.AllowDragSelectedCols = True
        Me.GridResenas.AllowResizeToFit = False
        Me.GridResenas.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridResenas.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridResenas.ExtendedTextColumns = Nothing
        Me.GridResenas.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridResenas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridResenas.Location = New System.Drawing.Point(16, 16)
        Me.GridResenas.Name = "GridResenas"
        Me.GridResenas.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridResenas.ResourceKeyForTooltip = Nothing
        Me.GridResenas.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideFloodEnterMode
        Me.GridResenas.ShowHandCursor = False
        Me.GridResenas.ShowPopUpForText = False
        Me.GridResenas.Size = New System.Drawing.Size(744, 112)
        Me.GridResenas.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.SingleClick
        Me.GridResenas.TabIndex = 0
        BaseStyle1.CheckBoxOptions.CheckedValue = "1"
        BaseStyle1.CheckBoxOptions.UncheckedValue = "0"
        BaseStyle1.Font.Bold = False
        BaseStyle1.Font.Facename = "Tahoma"
        BaseStyle1.Font.Italic = False
        BaseStyle1.Font.Size = 8.0!
        BaseStyle1.Font.Strikeout = False
        BaseStyle1.Font.Underline = False
        Me.GridResenas.TableStyle = BaseStyle1
        Me.GridResenas.ThemesEnabled = True
        '
        'panelBotones
        '
        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonGuardar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(624, 136)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(88, 38)
        Me.panelBotones.TabIndex = 3
        '
        'buttonGuardar
        '
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(8, 8)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(73, 24)
        Me.buttonGuardar.TabIndex = 2
        Me.buttonGuardar.Text = "Aceptar"
        '
        'labelResena
        '
        Me.labelResena.AllowChangeColor = False
        Me.labelResena.BackColor = System.Drawing.SystemColors.Window
        Me.labelResena.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelResena.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelResena.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelResena.Location = New System.Drawing.Point(16, 136)
        Me.labelResena.Multiline = True
        Me.labelResena.Name = "labelResena"
        Me.labelResena.ReadOnly = True
        Me.labelResena.ResourceKeyForTooltip = Nothing
        Me.labelResena.Size = New System.Drawing.Size(544, 40)
        Me.labelResena.TabIndex = 1
        Me.labelResena.TabStop = False
        Me.labelResena.Text = "Resena"
        '
        'FormResenas
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(778, 184)
        Me.Controls.Add(Me.labelResena)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.GridResenas)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormResenas"
        Me.Text = "Resenas"
        Me.Controls.SetChildIndex(Me.GridResenas, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.labelResena, 0)
        CType(Me.GridResenas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
