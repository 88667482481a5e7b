Partial Class FormSincroInfo
    Inherits Gui.Forms.WinForm

    Friend WithEvents labelCurrentStatus As Gui.Forms.WinLabel
    Friend WithEvents imgBackground As Gui.Forms.WinPictureBox
    Private components As System.ComponentModel.IContainer
    Private WithEvents labelArchivo As Gui.Forms.WinLabel
    Private WithEvents labelKbEstado As Gui.Forms.WinLabel
    Private WithEvents progressBarFile As System.Windows.Forms.ProgressBar
    Private WithEvents imgBackgroundProgress As Gui.Forms.WinPictureBox
    Private WithEvents labelKb As Gui.Forms.WinLabel
    Private WithEvents LabelKbTotales As Gui.Forms.WinLabel

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSincroInfo))
        Me.imgBackground = New Gui.Forms.WinPictureBox
        Me.labelCurrentStatus = New Gui.Forms.WinLabel
        Me.labelArchivo = New Gui.Forms.WinLabel
        Me.labelKbEstado = New Gui.Forms.WinLabel
        Me.progressBarFile = New System.Windows.Forms.ProgressBar
        Me.imgBackgroundProgress = New Gui.Forms.WinPictureBox
        Me.labelKb = New Gui.Forms.WinLabel
        Me.LabelKbTotales = New Gui.Forms.WinLabel
        CType(Me.imgBackground, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgBackgroundProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'imgBackground
        '
        Me.imgBackground.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.imgBackground.Dock = System.Windows.Forms.DockStyle.Fill
        Me.imgBackground.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.imgBackground.Location = New System.Drawing.Point(0, 0)
        Me.imgBackground.Name = "imgBackground"
        Me.imgBackground.ResourceKeyForTooltip = Nothing
        Me.imgBackground.Size = New System.Drawing.Size(366, 218)
        Me.imgBackground.TabIndex = 1
        Me.imgBackground.TabStop = False
        '
        'labelCurrentStatus
        '
        Me.labelCurrentStatus.AllowChangeColor = False
        Me.labelCurrentStatus.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.labelCurrentStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCurrentStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelCurrentStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCurrentStatus.Location = New System.Drawing.Point(6, 130)
        Me.labelCurrentStatus.Multiline = True
        Me.labelCurrentStatus.Name = "labelCurrentStatus"
        Me.labelCurrentStatus.ReadOnly = True
        Me.labelCurrentStatus.ResourceKeyForTooltip = Nothing
        Me.labelCurrentStatus.Size = New System.Drawing.Size(351, 16)
        Me.labelCurrentStatus.TabIndex = 2
        Me.labelCurrentStatus.TabStop = False
        Me.labelCurrentStatus.Text = "Cargando..."
        '
        'labelArchivo
        '
        Me.labelArchivo.AllowChangeColor = False
        Me.labelArchivo.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.labelArchivo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelArchivo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelArchivo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelArchivo.Location = New System.Drawing.Point(12, 157)
        Me.labelArchivo.Multiline = True
        Me.labelArchivo.Name = "labelArchivo"
        Me.labelArchivo.ReadOnly = True
        Me.labelArchivo.ResourceKeyForTooltip = Nothing
        Me.labelArchivo.Size = New System.Drawing.Size(330, 15)
        Me.labelArchivo.TabIndex = 3
        Me.labelArchivo.TabStop = False
        Me.labelArchivo.Text = "Archivo"
        '
        'labelKbEstado
        '
        Me.labelKbEstado.AllowChangeColor = False
        Me.labelKbEstado.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.labelKbEstado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelKbEstado.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelKbEstado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelKbEstado.Location = New System.Drawing.Point(12, 194)
        Me.labelKbEstado.Multiline = True
        Me.labelKbEstado.Name = "labelKbEstado"
        Me.labelKbEstado.ReadOnly = True
        Me.labelKbEstado.ResourceKeyForTooltip = Nothing
        Me.labelKbEstado.Size = New System.Drawing.Size(62, 16)
        Me.labelKbEstado.TabIndex = 4
        Me.labelKbEstado.TabStop = False
        Me.labelKbEstado.Text = "..."
        '
        'progressBarFile
        '
        Me.progressBarFile.Location = New System.Drawing.Point(12, 176)
        Me.progressBarFile.Name = "progressBarFile"
        Me.progressBarFile.Size = New System.Drawing.Size(330, 14)
        Me.progressBarFile.TabIndex = 5
        '
        'imgBackgroundProgress
        '
        Me.imgBackgroundProgress.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.imgBackgroundProgress.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.imgBackgroundProgress.Image = CType(resources.GetObject("imgBackgroundProgress.Image"), System.Drawing.Image)
        Me.imgBackgroundProgress.Location = New System.Drawing.Point(0, 149)
        Me.imgBackgroundProgress.Name = "imgBackgroundProgress"
        Me.imgBackgroundProgress.ResourceKeyForTooltip = Nothing
        Me.imgBackgroundProgress.Size = New System.Drawing.Size(363, 75)
        Me.imgBackgroundProgress.TabIndex = 6
        Me.imgBackgroundProgress.TabStop = False
        Me.imgBackgroundProgress.Visible = False
        '
        'labelKb
        '
        Me.labelKb.AllowChangeColor = False
        Me.labelKb.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.labelKb.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelKb.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelKb.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelKb.Location = New System.Drawing.Point(34, 194)
        Me.labelKb.Multiline = True
        Me.labelKb.Name = "labelKb"
        Me.labelKb.ReadOnly = True
        Me.labelKb.ResourceKeyForTooltip = Nothing
        Me.labelKb.Size = New System.Drawing.Size(40, 16)
        Me.labelKb.TabIndex = 7
        Me.labelKb.TabStop = False
        Me.labelKb.Text = "65999"
        Me.labelKb.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.labelKb.Visible = False
        '
        'LabelKbTotales
        '
        Me.LabelKbTotales.AllowChangeColor = False
        Me.LabelKbTotales.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.LabelKbTotales.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelKbTotales.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelKbTotales.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelKbTotales.Location = New System.Drawing.Point(72, 194)
        Me.LabelKbTotales.Multiline = True
        Me.LabelKbTotales.Name = "LabelKbTotales"
        Me.LabelKbTotales.ReadOnly = True
        Me.LabelKbTotales.ResourceKeyForTooltip = Nothing
        Me.LabelKbTotales.Size = New System.Drawing.Size(93, 16)
        Me.LabelKbTotales.TabIndex = 9
        Me.LabelKbTotales.TabStop = False
        Me.LabelKbTotales.Text = "de"
        Me.LabelKbTotales.Visible = False
        '
        'FormSincroInfo
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(390, 218)
        Me.Controls.Add(Me.LabelKbTotales)
        Me.Controls.Add(Me.labelKb)
        Me.Controls.Add(Me.labelKbEstado)
        Me.Controls.Add(Me.progressBarFile)
        Me.Controls.Add(Me.labelArchivo)
        Me.Controls.Add(Me.labelCurrentStatus)
        Me.Controls.Add(Me.imgBackground)
        Me.Controls.Add(Me.imgBackgroundProgress)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormSincroInfo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.SetChildIndex(Me.imgBackgroundProgress, 0)
        Me.Controls.SetChildIndex(Me.imgBackground, 0)
        Me.Controls.SetChildIndex(Me.labelCurrentStatus, 0)
        Me.Controls.SetChildIndex(Me.labelArchivo, 0)
        Me.Controls.SetChildIndex(Me.progressBarFile, 0)
        Me.Controls.SetChildIndex(Me.labelKbEstado, 0)
        Me.Controls.SetChildIndex(Me.labelKb, 0)
        Me.Controls.SetChildIndex(Me.LabelKbTotales, 0)
        CType(Me.imgBackground, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgBackgroundProgress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
