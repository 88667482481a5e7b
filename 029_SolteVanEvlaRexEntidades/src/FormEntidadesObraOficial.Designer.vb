Imports Gui
Imports Gui.Forms

Partial Class FormEntidadesObraOficial
    Inherits Gui.Forms.WinForm

#Region " Dispose de la Clase FormDocumentosReSincronizar "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region " Windows Form Designer generated code "

    Private components As System.ComponentModel.IContainer

    Friend WithEvents panelBotones As PanelRedondo
    Friend WithEvents buttonGuardar As Gui.Forms.WinButton
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents PanelBusquedaSencilla As PanelBusquedaSencilla
    Friend WithEvents GridEntidadesObraOficial As Gui.Forms.WinDataGrid
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Me.panelBotones = New PanelRedondo()
        Me.buttonGuardar = New Gui.Forms.WinButton()
        Me.buttonCancelar = New Gui.Forms.WinButton()
        Me.PanelBusquedaSencilla = New PanelBusquedaSencilla()
        Me.GridEntidadesObraOficial = New Gui.Forms.WinDataGrid()
        Me.panelBotones.SuspendLayout()
        CType(Me.GridEntidadesObraOficial, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panelBotones
        '
        Me.panelBotones.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonGuardar)
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(608, 568)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(176, 41)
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
        'PanelBusquedaSencilla
        '
        Me.PanelBusquedaSencilla.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.PanelBusquedaSencilla.FiltroAdicional = Nothing
        Me.PanelBusquedaSencilla.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelBusquedaSencilla.HabilitaRetornoParaBuscar = False
        Me.PanelBusquedaSencilla.Location = New System.Drawing.Point(0, 8)
        Me.PanelBusquedaSencilla.Name = "PanelBusquedaSencilla"
        Me.PanelBusquedaSencilla.Paginar = True
        Me.PanelBusquedaSencilla.ResultadosPorPagina = 25
        Me.PanelBusquedaSencilla.Size = New System.Drawing.Size(800, 64)
        Me.PanelBusquedaSencilla.TabIndex = 26
        '
        'GridEntidadesObraOficial
        '
        Me.GridEntidadesObraOficial.AllowDragSelectedCols = True
        Me.GridEntidadesObraOficial.AllowResizeToFit = False
        Me.GridEntidadesObraOficial.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridEntidadesObraOficial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GridEntidadesObraOficial.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridEntidadesObraOficial.ExtendedTextColumns = Nothing
        Me.GridEntidadesObraOficial.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridEntidadesObraOficial.ForeColor = System.Drawing.SystemColors.Highlight
        Me.GridEntidadesObraOficial.Location = New System.Drawing.Point(8, 80)
        Me.GridEntidadesObraOficial.Name = "GridEntidadesObraOficial"
        Me.GridEntidadesObraOficial.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridEntidadesObraOficial.ResourceKeyForTooltip = Nothing
        Me.GridEntidadesObraOficial.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideWhenNotActive
        Me.GridEntidadesObraOficial.ShowHandCursor = False
        Me.GridEntidadesObraOficial.ShowPopUpForText = False
        Me.GridEntidadesObraOficial.Size = New System.Drawing.Size(784, 480)
        Me.GridEntidadesObraOficial.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.SortMultipleColumns
        Me.GridEntidadesObraOficial.TabIndex = 10
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridEntidadesObraOficial.TableStyle = GridStyleInfo1
        Me.GridEntidadesObraOficial.ThemesEnabled = True
        '
        'FormEntidadesObraOficial
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(832, 662)
        Me.ControlBox = False
        Me.Controls.Add(Me.GridEntidadesObraOficial)
        Me.Controls.Add(Me.PanelBusquedaSencilla)
        Me.Controls.Add(Me.panelBotones)
        Me.Name = "FormEntidadesObraOficial"
        Me.Text = "Documentos ReSincronizar"
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.PanelBusquedaSencilla, 0)
        Me.Controls.SetChildIndex(Me.GridEntidadesObraOficial, 0)
        Me.panelBotones.ResumeLayout(False)
        CType(Me.GridEntidadesObraOficial, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
