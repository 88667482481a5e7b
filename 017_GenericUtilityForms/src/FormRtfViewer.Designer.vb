Partial Public Class FormRtfViewer
	Inherits Gui.Forms.WinForm

	'Form overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	' Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Public WithEvents RichTextViewer As System.Windows.Forms.RichTextBox

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.RichTextViewer = New System.Windows.Forms.RichTextBox()
		Me.SuspendLayout()
		'
		'RichTextViewer
		'
		Me.RichTextViewer.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right)
		Me.RichTextViewer.Location = New System.Drawing.Point(0, 0)
		Me.RichTextViewer.Name = "RichTextViewer"
		Me.RichTextViewer.ReadOnly = True
		Me.RichTextViewer.Size = New System.Drawing.Size(410, 260)
		Me.RichTextViewer.TabIndex = 0
		Me.RichTextViewer.Text = ""
		'
		'FormRtfViewer
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(448, 261)
		Me.Controls.Add(Me.RichTextViewer)
		Me.Name = "FormRtfViewer"
		Me.Text = "FormRtfViewer"
		Me.Controls.SetChildIndex(Me.RichTextViewer, 0)
		Me.ResumeLayout(False)

	End Sub

End Class
