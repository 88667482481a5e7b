Partial Public Class FormResultados

    Private Sub InitializeComponent()
        Me.panelFill.SuspendLayout()
        Me.panelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelFill
        '
        Me.panelFill.Name = "panelFill"
        Me.panelFill.Size = New System.Drawing.Size(690, 392)
        '
        'oWinPaginationDataGrid
        '
        Me.oWinPaginationDataGrid.Name = "oWinPaginationDataGrid"
        Me.oWinPaginationDataGrid.Size = New System.Drawing.Size(674, 306)
        '
        'buttonSearch
        '
        Me.buttonSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonSearch.Location = New System.Drawing.Point(140, 8)
        Me.buttonSearch.Name = "buttonSearch"
        Me.buttonSearch.Visible = False
        '
        'buttonPrintPreview
        '
        Me.buttonPrintPreview.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonPrintPreview.Location = New System.Drawing.Point(-132, 8)
        Me.buttonPrintPreview.Name = "buttonPrintPreview"
        Me.buttonPrintPreview.Size = New System.Drawing.Size(132, 24)
        '
        'buttonSelect
        '
        Me.buttonSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonSelect.Location = New System.Drawing.Point(-132, 8)
        Me.buttonSelect.Name = "buttonSelect"
        Me.buttonSelect.Size = New System.Drawing.Size(132, 24)
        '
        'buttonPrint
        '
        Me.buttonPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonPrint.Location = New System.Drawing.Point(6, 8)
        Me.buttonPrint.Name = "buttonPrint"
        '
        'buttonViewAllColumns
        '
        Me.buttonViewAllColumns.Location = New System.Drawing.Point(602, 8)
        Me.buttonViewAllColumns.Name = "buttonViewAllColumns"
        '
        'buttonViewBasicColumns
        '
        Me.buttonViewBasicColumns.Location = New System.Drawing.Point(650, 8)
        Me.buttonViewBasicColumns.Name = "buttonViewBasicColumns"
        '
        'panelButtons
        '
        Me.panelButtons.Location = New System.Drawing.Point(552, 350)
        Me.panelButtons.Name = "panelButtons"
        '
        'labelFilter
        '
        Me.labelFilter.Name = "labelFilter"
        '
        'buttonPrintClipboard
        '
        Me.buttonPrintClipboard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonPrintClipboard.Location = New System.Drawing.Point(-132, 8)
        Me.buttonPrintClipboard.Name = "buttonPrintClipboard"
        Me.buttonPrintClipboard.Size = New System.Drawing.Size(132, 24)
        '
        'FormResultados
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(720, 390)
        Me.Name = "FormResultados"
        Me.Text = "FormResultados"
        Me.panelFill.ResumeLayout(False)
        Me.panelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
