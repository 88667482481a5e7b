Partial Public Class FormSobresyEtiquetas

#Region "Controles del formulario"
    Friend WithEvents WBBuscar As Gui.Forms.WinButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox

#End Region

    ''' <summary>
    ''' Metodo Dispose explicito para que se destruyan las referencias a otros objetos.
    ''' </summary>
    Public Overloads Sub Dispose()

        'Dispose al formulario de filtros
        If Not Me.m_oFormularioFiltros Is Nothing Then
            Me.m_oFormularioFiltros.Dispose()
        End If
        'Dispose al formulario
        DirectCast(Me, System.ComponentModel.Component).Dispose()

    End Sub

#Region " Código generado por el Diseñador de Windows Forms "

    Private Sub InitializeComponent()
        Me.WBBuscar = New Gui.Forms.WinButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.panelButtons.SuspendLayout()
        Me.panelFill.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelButtons
        '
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
        Me.oWinPaginationDataGrid.Size = New System.Drawing.Size(672, 232)
        Me.oWinPaginationDataGrid.Visible = True
        '
        'panelFill
        '
        Me.panelFill.Location = New System.Drawing.Point(0, 56)
        Me.panelFill.Size = New System.Drawing.Size(720, 280)
        Me.panelFill.Visible = True
        '
        'WBBuscar
        '
        Me.WBBuscar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WBBuscar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WBBuscar.Location = New System.Drawing.Point(16, 16)
        Me.WBBuscar.Name = "WBBuscar"
        Me.WBBuscar.ResourceKeyForBgImage = Nothing
        Me.WBBuscar.ResourceKeyForTooltip = Nothing
        Me.WBBuscar.Size = New System.Drawing.Size(184, 23)
        Me.WBBuscar.TabIndex = 14
        Me.WBBuscar.Text = "Búsqueda de Colegiados"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.WBBuscar})
        Me.GroupBox1.Location = New System.Drawing.Point(8, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(672, 48)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        '
        'FormSobresyEtiquetas
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(720, 461)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.panelFill, Me.GroupBox1})
        Me.Name = "FormSobresyEtiquetas"
        Me.Text = "Formulario de Sobres y Etiquetas"
        Me.panelButtons.ResumeLayout(False)
        Me.panelFill.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
