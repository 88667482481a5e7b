<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormFirmasDocumento
    Inherits Gui.Forms.WinForm


    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.gridFirmasColegiados = New System.Windows.Forms.DataGridView()
        Me.DataGridViewImageColumn1 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.IconoCarpeta = New System.Windows.Forms.DataGridViewImageColumn()
        Me.LabelTituloFirmasColegiados = New Gui.Forms.WinLabel()
        Me.LabelFirmasGenerico = New Gui.Forms.WinLabel()
        Me.GridFirmasGenerico = New System.Windows.Forms.DataGridView()
        Me.Valido = New System.Windows.Forms.DataGridViewImageColumn()
        Me.IconoCarpeta2 = New System.Windows.Forms.DataGridViewImageColumn()
        Me.btnValidar = New Gui.Forms.WinButton()
        Me.btnCerrar = New Gui.Forms.WinButton()
        CType(Me.gridFirmasColegiados, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridFirmasGenerico, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridFirmasColegiados
        '
        Me.gridFirmasColegiados.AllowUserToAddRows = False
        Me.gridFirmasColegiados.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.gridFirmasColegiados.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.gridFirmasColegiados.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.gridFirmasColegiados.BackgroundColor = System.Drawing.Color.White
        Me.gridFirmasColegiados.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridFirmasColegiados.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewImageColumn1, Me.IconoCarpeta})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.gridFirmasColegiados.DefaultCellStyle = DataGridViewCellStyle2
        Me.gridFirmasColegiados.GridColor = System.Drawing.Color.White
        Me.gridFirmasColegiados.Location = New System.Drawing.Point(21, 32)
        Me.gridFirmasColegiados.MultiSelect = False
        Me.gridFirmasColegiados.Name = "gridFirmasColegiados"
        Me.gridFirmasColegiados.ReadOnly = True
        Me.gridFirmasColegiados.RowHeadersVisible = False
        Me.gridFirmasColegiados.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridFirmasColegiados.Size = New System.Drawing.Size(841, 210)
        Me.gridFirmasColegiados.TabIndex = 4
        '
        'DataGridViewImageColumn1
        '
        Me.DataGridViewImageColumn1.HeaderText = " "
        Me.DataGridViewImageColumn1.Name = "DataGridViewImageColumn1"
        Me.DataGridViewImageColumn1.ReadOnly = True
        Me.DataGridViewImageColumn1.Width = 16
        '
        'IconoCarpeta
        '
        Me.IconoCarpeta.HeaderText = "  "
        Me.IconoCarpeta.Name = "IconoCarpeta"
        Me.IconoCarpeta.ReadOnly = True
        Me.IconoCarpeta.Width = 17
        '
        'LabelTituloFirmasColegiados
        '
        Me.LabelTituloFirmasColegiados.AllowChangeColor = False
        Me.LabelTituloFirmasColegiados.BackColor = System.Drawing.SystemColors.Window
        Me.LabelTituloFirmasColegiados.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelTituloFirmasColegiados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelTituloFirmasColegiados.Location = New System.Drawing.Point(21, 10)
        Me.LabelTituloFirmasColegiados.Multiline = True
        Me.LabelTituloFirmasColegiados.Name = "LabelTituloFirmasColegiados"
        Me.LabelTituloFirmasColegiados.ReadOnly = True
        Me.LabelTituloFirmasColegiados.ResourceKeyForTooltip = Nothing
        Me.LabelTituloFirmasColegiados.Size = New System.Drawing.Size(480, 20)
        Me.LabelTituloFirmasColegiados.TabIndex = 5
        Me.LabelTituloFirmasColegiados.TabStop = False
        Me.LabelTituloFirmasColegiados.Text = "Documentación a firmar por los arquitectos redactores"
        '
        'LabelFirmasGenerico
        '
        Me.LabelFirmasGenerico.AllowChangeColor = False
        Me.LabelFirmasGenerico.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFirmasGenerico.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFirmasGenerico.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFirmasGenerico.Location = New System.Drawing.Point(21, 257)
        Me.LabelFirmasGenerico.Multiline = True
        Me.LabelFirmasGenerico.Name = "LabelFirmasGenerico"
        Me.LabelFirmasGenerico.ReadOnly = True
        Me.LabelFirmasGenerico.ResourceKeyForTooltip = Nothing
        Me.LabelFirmasGenerico.Size = New System.Drawing.Size(480, 16)
        Me.LabelFirmasGenerico.TabIndex = 7
        Me.LabelFirmasGenerico.TabStop = False
        Me.LabelFirmasGenerico.Text = "Archivos sin firma necesaria de arquitecto"
        '
        'GridFirmasGenerico
        '
        Me.GridFirmasGenerico.AllowUserToAddRows = False
        Me.GridFirmasGenerico.AllowUserToDeleteRows = False
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.GridFirmasGenerico.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle3
        Me.GridFirmasGenerico.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.GridFirmasGenerico.BackgroundColor = System.Drawing.Color.White
        Me.GridFirmasGenerico.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridFirmasGenerico.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Valido, Me.IconoCarpeta2})
        Me.GridFirmasGenerico.GridColor = System.Drawing.Color.White
        Me.GridFirmasGenerico.Location = New System.Drawing.Point(21, 279)
        Me.GridFirmasGenerico.MultiSelect = False
        Me.GridFirmasGenerico.Name = "GridFirmasGenerico"
        Me.GridFirmasGenerico.ReadOnly = True
        Me.GridFirmasGenerico.RowHeadersVisible = False
        Me.GridFirmasGenerico.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.GridFirmasGenerico.Size = New System.Drawing.Size(841, 332)
        Me.GridFirmasGenerico.TabIndex = 6
        '
        'Valido
        '
        Me.Valido.HeaderText = ""
        Me.Valido.Name = "Valido"
        Me.Valido.ReadOnly = True
        Me.Valido.Width = 5
        '
        'IconoCarpeta2
        '
        Me.IconoCarpeta2.HeaderText = "  "
        Me.IconoCarpeta2.Name = "IconoCarpeta2"
        Me.IconoCarpeta2.ReadOnly = True
        Me.IconoCarpeta2.Width = 17
        '
        'btnValidar
        '
        Me.btnValidar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnValidar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnValidar.Location = New System.Drawing.Point(602, 628)
        Me.btnValidar.Name = "btnValidar"
        Me.btnValidar.ResourceKeyForBgImage = Nothing
        Me.btnValidar.ResourceKeyForTooltip = Nothing
        Me.btnValidar.Size = New System.Drawing.Size(147, 22)
        Me.btnValidar.TabIndex = 8
        Me.btnValidar.Text = "Validar firmas"
        Me.btnValidar.UseVisualStyleBackColor = True
        '
        'btnCerrar
        '
        Me.btnCerrar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCerrar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnCerrar.Location = New System.Drawing.Point(755, 628)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.ResourceKeyForBgImage = Nothing
        Me.btnCerrar.ResourceKeyForTooltip = Nothing
        Me.btnCerrar.Size = New System.Drawing.Size(107, 22)
        Me.btnCerrar.TabIndex = 9
        Me.btnCerrar.Text = "Cerrar"
        Me.btnCerrar.UseVisualStyleBackColor = True
        '
        'FormFirmasDocumento
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 666)
        Me.Controls.Add(Me.btnCerrar)
        Me.Controls.Add(Me.btnValidar)
        Me.Controls.Add(Me.LabelFirmasGenerico)
        Me.Controls.Add(Me.GridFirmasGenerico)
        Me.Controls.Add(Me.LabelTituloFirmasColegiados)
        Me.Controls.Add(Me.gridFirmasColegiados)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormFirmasDocumento"
        Me.Text = "FormFirmasDocumento"
        Me.Controls.SetChildIndex(Me.gridFirmasColegiados, 0)
        Me.Controls.SetChildIndex(Me.LabelTituloFirmasColegiados, 0)
        Me.Controls.SetChildIndex(Me.GridFirmasGenerico, 0)
        Me.Controls.SetChildIndex(Me.LabelFirmasGenerico, 0)
        Me.Controls.SetChildIndex(Me.btnValidar, 0)
        Me.Controls.SetChildIndex(Me.btnCerrar, 0)
        CType(Me.gridFirmasColegiados, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridFirmasGenerico, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gridFirmasColegiados As System.Windows.Forms.DataGridView
    Friend WithEvents LabelTituloFirmasColegiados As Gui.Forms.WinLabel
    Friend WithEvents LabelFirmasGenerico As Gui.Forms.WinLabel
    Friend WithEvents GridFirmasGenerico As System.Windows.Forms.DataGridView
    Friend WithEvents btnValidar As Gui.Forms.WinButton
    Friend WithEvents btnCerrar As Gui.Forms.WinButton
    Friend WithEvents DataGridViewImageColumn1 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents IconoCarpeta As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents Valido As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents IconoCarpeta2 As System.Windows.Forms.DataGridViewImageColumn
End Class
