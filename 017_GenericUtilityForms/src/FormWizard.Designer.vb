<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormWizard
    Inherits Gui.Forms.WinForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents btCancel As Gui.Forms.WinButton
    Friend WithEvents btNext As Gui.Forms.WinButton
    Friend WithEvents btPrevious As Gui.Forms.WinButton
    Friend WithEvents btFinish As Gui.Forms.WinButton

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btCancel = New Gui.Forms.WinButton
        Me.btNext = New Gui.Forms.WinButton
        Me.btPrevious = New Gui.Forms.WinButton
        Me.btFinish = New Gui.Forms.WinButton
        Me.PanelSteps = New Gui.Forms.WinPanel
        Me.SuspendLayout()
        '
        'btCancel
        '
        Me.btCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btCancel.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btCancel.Location = New System.Drawing.Point(247, 562)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.ResourceKeyForBgImage = Nothing
        Me.btCancel.ResourceKeyForTooltip = Nothing
        Me.btCancel.Size = New System.Drawing.Size(75, 22)
        Me.btCancel.TabIndex = 1
        Me.btCancel.Text = "Cancel"
        '
        'btNext
        '
        Me.btNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btNext.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btNext.Location = New System.Drawing.Point(93, 562)
        Me.btNext.Name = "btNext"
        Me.btNext.ResourceKeyForBgImage = Nothing
        Me.btNext.ResourceKeyForTooltip = Nothing
        Me.btNext.Size = New System.Drawing.Size(75, 22)
        Me.btNext.TabIndex = 2
        Me.btNext.Text = "Next"
        '
        'btPrevious
        '
        Me.btPrevious.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btPrevious.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btPrevious.Location = New System.Drawing.Point(16, 562)
        Me.btPrevious.Name = "btPrevious"
        Me.btPrevious.ResourceKeyForBgImage = Nothing
        Me.btPrevious.ResourceKeyForTooltip = Nothing
        Me.btPrevious.Size = New System.Drawing.Size(75, 22)
        Me.btPrevious.TabIndex = 3
        Me.btPrevious.Text = "Previous"
        '
        'btFinish
        '
        Me.btFinish.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btFinish.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btFinish.Location = New System.Drawing.Point(170, 562)
        Me.btFinish.Name = "btFinish"
        Me.btFinish.ResourceKeyForBgImage = Nothing
        Me.btFinish.ResourceKeyForTooltip = Nothing
        Me.btFinish.Size = New System.Drawing.Size(75, 22)
        Me.btFinish.TabIndex = 4
        Me.btFinish.Text = "Finish"
        '
        'PanelSteps
        '
        Me.PanelSteps.AllowChangeColor = False
        Me.PanelSteps.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelSteps.BackColor = System.Drawing.SystemColors.Window
        Me.PanelSteps.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelSteps.Location = New System.Drawing.Point(12, 5)
        Me.PanelSteps.Name = "PanelSteps"
        Me.PanelSteps.Size = New System.Drawing.Size(346, 537)
        Me.PanelSteps.TabIndex = 5
        '
        'FormWizard
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(370, 592)
        Me.Controls.Add(Me.btFinish)
        Me.Controls.Add(Me.btPrevious)
        Me.Controls.Add(Me.btNext)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.PanelSteps)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormWizard"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FormWizard"
        Me.Controls.SetChildIndex(Me.PanelSteps, 0)
        Me.Controls.SetChildIndex(Me.btCancel, 0)
        Me.Controls.SetChildIndex(Me.btNext, 0)
        Me.Controls.SetChildIndex(Me.btPrevious, 0)
        Me.Controls.SetChildIndex(Me.btFinish, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelSteps As Gui.Forms.WinPanel



End Class
