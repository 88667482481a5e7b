<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizardDocumentoNuevo4
    Inherits Gui.Forms.WinUserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents labelTipoContinuacionVersion As Gui.Forms.WinLabel
    Friend WithEvents rbtUltimaVersion As Gui.Forms.WinRadioButton
    Friend WithEvents labelDescripcionUltimaVersion As Gui.Forms.WinLabel
    Friend WithEvents LabelDescripcionOtrasVersiones As Gui.Forms.WinLabel
    Friend WithEvents rbtOtrasVersiones As Gui.Forms.WinRadioButton
    Friend WithEvents cmbVersiones As Gui.Forms.WinComboBox
    Friend WithEvents listVersiones As Gui.Forms.WinListView

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.labelTipoContinuacionVersion = New Gui.Forms.WinLabel()
        Me.rbtUltimaVersion = New Gui.Forms.WinRadioButton()
        Me.labelDescripcionUltimaVersion = New Gui.Forms.WinLabel()
        Me.LabelDescripcionOtrasVersiones = New Gui.Forms.WinLabel()
        Me.rbtOtrasVersiones = New Gui.Forms.WinRadioButton()
        Me.cmbVersiones = New Gui.Forms.WinComboBox()
        Me.listVersiones = New Gui.Forms.WinListView()
        Me.SuspendLayout()
        '
        'labelTipoContinuacionVersion
        '
        Me.labelTipoContinuacionVersion.AllowChangeColor = False
        Me.labelTipoContinuacionVersion.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelTipoContinuacionVersion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipoContinuacionVersion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTipoContinuacionVersion.Location = New System.Drawing.Point(54, 13)
        Me.labelTipoContinuacionVersion.Multiline = True
        Me.labelTipoContinuacionVersion.Name = "labelTipoContinuacionVersion"
        Me.labelTipoContinuacionVersion.ReadOnly = True
        Me.labelTipoContinuacionVersion.ResourceKeyForTooltip = Nothing
        Me.labelTipoContinuacionVersion.Size = New System.Drawing.Size(235, 20)
        Me.labelTipoContinuacionVersion.TabIndex = 0
        Me.labelTipoContinuacionVersion.TabStop = False
        Me.labelTipoContinuacionVersion.Text = "Documentación del trabajo profesional"
        '
        'rbtUltimaVersion
        '
        Me.rbtUltimaVersion.AutoSize = True
        Me.rbtUltimaVersion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtUltimaVersion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtUltimaVersion.Location = New System.Drawing.Point(54, 53)
        Me.rbtUltimaVersion.Name = "rbtUltimaVersion"
        Me.rbtUltimaVersion.ResourceKeyForTooltip = Nothing
        Me.rbtUltimaVersion.Size = New System.Drawing.Size(254, 22)
        Me.rbtUltimaVersion.TabIndex = 1
        Me.rbtUltimaVersion.TabStop = True
        Me.rbtUltimaVersion.Text = "Continuar sobre la última versión de "
        Me.rbtUltimaVersion.UseVisualStyleBackColor = True
        '
        'labelDescripcionUltimaVersion
        '
        Me.labelDescripcionUltimaVersion.AllowChangeColor = False
        Me.labelDescripcionUltimaVersion.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelDescripcionUltimaVersion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDescripcionUltimaVersion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDescripcionUltimaVersion.Location = New System.Drawing.Point(64, 81)
        Me.labelDescripcionUltimaVersion.Multiline = True
        Me.labelDescripcionUltimaVersion.Name = "labelDescripcionUltimaVersion"
        Me.labelDescripcionUltimaVersion.ReadOnly = True
        Me.labelDescripcionUltimaVersion.ResourceKeyForTooltip = Nothing
        Me.labelDescripcionUltimaVersion.Size = New System.Drawing.Size(600, 22)
        Me.labelDescripcionUltimaVersion.TabIndex = 2
        Me.labelDescripcionUltimaVersion.TabStop = False
        Me.labelDescripcionUltimaVersion.Text = "La documentación se agrega, modifica o complementa sobre la última versión del tra" & _
            "bajo profesional"
        '
        'LabelDescripcionOtrasVersiones
        '
        Me.LabelDescripcionOtrasVersiones.AllowChangeColor = False
        Me.LabelDescripcionOtrasVersiones.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.LabelDescripcionOtrasVersiones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelDescripcionOtrasVersiones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelDescripcionOtrasVersiones.Location = New System.Drawing.Point(64, 148)
        Me.LabelDescripcionOtrasVersiones.Multiline = True
        Me.LabelDescripcionOtrasVersiones.Name = "LabelDescripcionOtrasVersiones"
        Me.LabelDescripcionOtrasVersiones.ReadOnly = True
        Me.LabelDescripcionOtrasVersiones.ResourceKeyForTooltip = Nothing
        Me.LabelDescripcionOtrasVersiones.Size = New System.Drawing.Size(600, 36)
        Me.LabelDescripcionOtrasVersiones.TabIndex = 4
        Me.LabelDescripcionOtrasVersiones.TabStop = False
        Me.LabelDescripcionOtrasVersiones.Text = "Seleccione esta opción en el caso de que quiera partir de versiones anteriores. En" & _
            " ese caso, los visados quedarán sin efecto"
        '
        'rbtOtrasVersiones
        '
        Me.rbtOtrasVersiones.AutoSize = True
        Me.rbtOtrasVersiones.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtOtrasVersiones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtOtrasVersiones.Location = New System.Drawing.Point(54, 120)
        Me.rbtOtrasVersiones.Name = "rbtOtrasVersiones"
        Me.rbtOtrasVersiones.ResourceKeyForTooltip = Nothing
        Me.rbtOtrasVersiones.Size = New System.Drawing.Size(231, 22)
        Me.rbtOtrasVersiones.TabIndex = 3
        Me.rbtOtrasVersiones.TabStop = True
        Me.rbtOtrasVersiones.Text = "Partir de versiones anteriores de "
        Me.rbtOtrasVersiones.UseVisualStyleBackColor = True
        '
        'cmbVersiones
        '
        Me.cmbVersiones.AllowChangeColor = False
        Me.cmbVersiones.AutoComplete = False
        Me.cmbVersiones.CurrentEditionMode = Gui.EditionModes.None
        Me.cmbVersiones.DisplayMember = Nothing
        Me.cmbVersiones.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVersiones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.cmbVersiones.FormattingEnabled = True
        Me.cmbVersiones.Location = New System.Drawing.Point(64, 195)
        Me.cmbVersiones.Name = "cmbVersiones"
        Me.cmbVersiones.ResourceKeyForTooltip = Nothing
        Me.cmbVersiones.Size = New System.Drawing.Size(308, 24)
        Me.cmbVersiones.TabIndex = 5
        Me.cmbVersiones.ValueMember = Nothing
        '
        'listVersiones
        '
        Me.listVersiones.AllowColumnReorder = True
        Me.listVersiones.BackColor = System.Drawing.Color.White
        Me.listVersiones.FullRowSelect = True
        Me.listVersiones.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.listVersiones.Location = New System.Drawing.Point(64, 235)
        Me.listVersiones.Name = "listVersiones"
        Me.listVersiones.ResourceKeyForToolTip = Nothing
        Me.listVersiones.ShowHandCursor = False
        Me.listVersiones.Size = New System.Drawing.Size(459, 119)
        Me.listVersiones.TabIndex = 6
        Me.listVersiones.UseCompatibleStateImageBehavior = False
        Me.listVersiones.View = System.Windows.Forms.View.Details
        '
        'WizardDocumentoNuevo4
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.listVersiones)
        Me.Controls.Add(Me.cmbVersiones)
        Me.Controls.Add(Me.LabelDescripcionOtrasVersiones)
        Me.Controls.Add(Me.rbtOtrasVersiones)
        Me.Controls.Add(Me.labelDescripcionUltimaVersion)
        Me.Controls.Add(Me.rbtUltimaVersion)
        Me.Controls.Add(Me.labelTipoContinuacionVersion)
        Me.Name = "WizardDocumentoNuevo4"
        Me.Size = New System.Drawing.Size(706, 412)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
