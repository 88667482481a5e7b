Partial Class WinForm

    Friend WithEvents WinPanel1 As WinPanel
    Friend WithEvents buttonWinFormClose As WinImageButton
    Friend WithEvents m_ToolTipInner As Gui.Forms.WinToolTip

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WinForm))
        Me.WinPanel1 = New WinPanel()
        Me.buttonWinFormClose = New WinImageButton()
        Me.m_ToolTipInner = New WinToolTip()
        Me.WinPanel1.SuspendLayout()
        CType(Me.buttonWinFormClose, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WinPanel1
        '
        Me.WinPanel1.AllowChangeColor = False
        Me.WinPanel1.Controls.Add(Me.buttonWinFormClose)
        Me.WinPanel1.Controls.Add(Me.m_ToolTipInner)
        Me.WinPanel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.WinPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPanel1.Location = New System.Drawing.Point(464, 0)
        Me.WinPanel1.Name = "WinPanel1"
        Me.WinPanel1.Size = New System.Drawing.Size(24, 238)
        Me.WinPanel1.TabIndex = 0
        '
        'buttonWinFormClose
        '
        Me.buttonWinFormClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonWinFormClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.buttonWinFormClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonWinFormClose.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.buttonWinFormClose.Location = New System.Drawing.Point(1, 8)
        Me.buttonWinFormClose.Name = "buttonWinFormClose"
        Me.buttonWinFormClose.ResourceKeyForImage = "buttonClose"
        Me.buttonWinFormClose.ResourceKeyForImageDown = "buttonCloseDown"
        Me.buttonWinFormClose.ResourceKeyForImageOver = "buttonCloseOver"
        Me.buttonWinFormClose.ResourceKeyForText = Nothing
        Me.buttonWinFormClose.ResourceKeyForTooltip = Nothing
        Me.buttonWinFormClose.Size = New System.Drawing.Size(18, 18)
        Me.buttonWinFormClose.TabIndex = 0
        Me.buttonWinFormClose.TabStop = False
        '
        'm_ToolTipInner
        '
        Me.m_ToolTipInner.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.m_ToolTipInner.Location = New System.Drawing.Point(0, 200)
        Me.m_ToolTipInner.Name = "m_ToolTipInner"
        Me.m_ToolTipInner.Size = New System.Drawing.Size(56, 24)
        Me.m_ToolTipInner.TabIndex = 1
        Me.m_ToolTipInner.Text = "WinToolTip1"
        Me.m_ToolTipInner.Visible = False
        '
        'WinForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(488, 238)
        Me.Controls.Add(Me.WinPanel1)
        ' The form's .resx is not among the sources: without it the form keeps the default icon.
        Try
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
        Me.Name = "WinForm"
        Me.WinPanel1.ResumeLayout(False)
        CType(Me.buttonWinFormClose, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
