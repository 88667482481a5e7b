Imports Generic.UtilityForms

Partial Public Class FormBusquedayResultados
    Inherits FormResults

    Friend WithEvents panelBusqueda As PanelBusquedaSencilla

    Private Sub InitializeComponent()
        Me.panelBusqueda = New SolteVan.EvlaRex.PanelBusquedaSencilla
        Me.panelButtons.SuspendLayout()
        Me.panelFill.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelButtons
        '
        Me.panelButtons.Location = New System.Drawing.Point(136, 321)
        Me.panelButtons.Visible = True
        '
        'buttonSelect
        '
        Me.buttonSelect.Visible = True
        '
        'buttonPrintPreview
        '
        Me.buttonPrintPreview.Visible = True
        '
        'buttonPrint
        '
        Me.buttonPrint.Visible = True
        '
        'buttonSearch
        '
        Me.buttonSearch.Visible = True
        '
        'oWinPaginationDataGrid
        '
        Me.oWinPaginationDataGrid.Size = New System.Drawing.Size(672, 274)
        Me.oWinPaginationDataGrid.Visible = True
        '
        'panelFill
        '
        Me.panelFill.Location = New System.Drawing.Point(0, 72)
        Me.panelFill.Size = New System.Drawing.Size(720, 422)
        Me.panelFill.Visible = True
        '
        'panelBusqueda
        '
        Me.panelBusqueda.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelBusqueda.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.panelBusqueda.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBusqueda.Name = "panelBusqueda"
        Me.panelBusqueda.Size = New System.Drawing.Size(688, 72)
        Me.panelBusqueda.TabIndex = 14
        '
        'FormBusquedayResultados
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(720, 430)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.panelFill, Me.panelBusqueda})
        Me.Name = "FormBusquedayResultados"
        Me.panelButtons.ResumeLayout(False)
        Me.panelFill.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
