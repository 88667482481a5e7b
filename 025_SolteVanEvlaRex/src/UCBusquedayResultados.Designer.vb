Partial Class UCBusquedayResultados
    Inherits Gui.Forms.WinUserControl

    Friend WithEvents panelBusqueda As SolteVan.EvlaRex.PanelBusquedaSencilla
    Public WithEvents gridResultados As Gui.Forms.WinPaginationDataGrid
    
    Private Sub InitializeComponent()
        Me.panelBusqueda = New SolteVan.EvlaRex.PanelBusquedaSencilla
        Me.gridResultados = New Gui.Forms.WinPaginationDataGrid
        Me.SuspendLayout()
        '
        'panelBusqueda
        '
        Me.panelBusqueda.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelBusqueda.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.panelBusqueda.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBusqueda.HabilitaRetornoParaBuscar = True
        Me.panelBusqueda.Location = New System.Drawing.Point(0, 0)
        Me.panelBusqueda.Name = "panelBusqueda"
        Me.panelBusqueda.Paginar = True
        Me.panelBusqueda.ResultadosPorPagina = 25
        Me.panelBusqueda.Size = New System.Drawing.Size(648, 57)
        Me.panelBusqueda.TabIndex = 0
        '
        'gridResultados
        '
        Me.gridResultados.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridResultados.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.gridResultados.CurrentPage = 1
        Me.gridResultados.Location = New System.Drawing.Point(8, 64)
        Me.gridResultados.Name = "gridResultados"
        Me.gridResultados.RegisterCount = 0
        Me.gridResultados.RowsPerPage = 13
        Me.gridResultados.ShowHandCursor = True
        Me.gridResultados.Size = New System.Drawing.Size(632, 304)
        Me.gridResultados.TabIndex = 1
        '
        'UCBusquedayResultados
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Controls.Add(Me.gridResultados)
        Me.Controls.Add(Me.panelBusqueda)
        Me.Name = "UCBusquedayResultados"
        Me.Size = New System.Drawing.Size(648, 376)
        Me.ResumeLayout(False)

    End Sub
End Class
