<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSeleccion
    Inherits Gui.Forms.WinForm

    'Form invalida a Dispose para limpiar la lista de componentes.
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

    Friend WithEvents PictInfo As Gui.Forms.WinPictureBox
    Friend WithEvents LabelTitulo As Gui.Forms.WinLabel
    Friend WithEvents btnAceptar As Gui.Forms.WinButton
    Friend WithEvents WinPanel As Gui.Forms.WinPanel
    Friend WithEvents btnCancelar As Gui.Forms.WinButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PanelCabecera As System.Windows.Forms.Panel

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PictInfo = New Gui.Forms.WinPictureBox
        Me.LabelTitulo = New Gui.Forms.WinLabel
        Me.btnAceptar = New Gui.Forms.WinButton
        Me.WinPanel = New Gui.Forms.WinPanel
        Me.btnCancelar = New Gui.Forms.WinButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.PanelCabecera = New System.Windows.Forms.Panel
        CType(Me.PictInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictInfo
        '
        Me.PictInfo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PictInfo.InitialImage = Nothing
        Me.PictInfo.Location = New System.Drawing.Point(26, 28)
        Me.PictInfo.Name = "PictInfo"
        Me.PictInfo.ResourceKeyForTooltip = Nothing
        Me.PictInfo.Size = New System.Drawing.Size(31, 41)
        Me.PictInfo.TabIndex = 1
        Me.PictInfo.TabStop = False
        '
        'PanelCabecera
        '
        Me.PanelCabecera.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelCabecera.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelCabecera.Location = New System.Drawing.Point(0, 0)
        Me.PanelCabecera.Name = "PanelCabecera"
        Me.PanelCabecera.Size = New System.Drawing.Size(634, 24)
        Me.PanelCabecera.TabIndex = 8
        '
        'LabelTitulo
        '
        Me.LabelTitulo.AllowChangeColor = False
        Me.LabelTitulo.BackColor = System.Drawing.SystemColors.Window
        Me.LabelTitulo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelTitulo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitulo.Location = New System.Drawing.Point(72, 38)
        Me.LabelTitulo.Multiline = True
        Me.LabelTitulo.Name = "LabelTitulo"
        Me.LabelTitulo.ReadOnly = True
        Me.LabelTitulo.ResourceKeyForTooltip = Nothing
        Me.LabelTitulo.Size = New System.Drawing.Size(552, 20)
        Me.LabelTitulo.TabIndex = 2
        Me.LabelTitulo.TabStop = False
        Me.LabelTitulo.Text = "Título "
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnAceptar.Location = New System.Drawing.Point(221, 513)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.ResourceKeyForBgImage = Nothing
        Me.btnAceptar.ResourceKeyForTooltip = Nothing
        Me.btnAceptar.Size = New System.Drawing.Size(90, 22)
        Me.btnAceptar.TabIndex = 5
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'WinPanel
        '
        Me.WinPanel.AllowChangeColor = False
        Me.WinPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.WinPanel.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPanel.Location = New System.Drawing.Point(12, 71)
        Me.WinPanel.Name = "WinPanel"
        Me.WinPanel.Size = New System.Drawing.Size(608, 436)
        Me.WinPanel.TabIndex = 6
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnCancelar.Location = New System.Drawing.Point(317, 513)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.ResourceKeyForBgImage = Nothing
        Me.btnCancelar.ResourceKeyForTooltip = Nothing
        Me.btnCancelar.Size = New System.Drawing.Size(90, 22)
        Me.btnCancelar.TabIndex = 7
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        Me.btnCancelar.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(634, 547)
        Me.Panel1.TabIndex = 8
        '
        'FormSeleccion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(634, 547)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.LabelTitulo)
        Me.Controls.Add(Me.PictInfo)
        Me.Controls.Add(Me.WinPanel)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.PanelCabecera)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSeleccion"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Información"
        Me.Controls.SetChildIndex(Me.PanelCabecera, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.WinPanel, 0)
        Me.Controls.SetChildIndex(Me.PictInfo, 0)
        Me.Controls.SetChildIndex(Me.LabelTitulo, 0)
        Me.Controls.SetChildIndex(Me.btnAceptar, 0)
        Me.Controls.SetChildIndex(Me.btnCancelar, 0)
        CType(Me.PictInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
