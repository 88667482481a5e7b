<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UCHTMLEditor
    Inherits Gui.Forms.WinUserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents HtmlEditorControl As AxDHTMLEDLib.AxDHTMLEdit
    Friend WithEvents WinToolBarCommands As Gui.Forms.WinToolbar
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(UCHTMLEditor))
        Me.HtmlEditorControl = New AxDHTMLEDLib.AxDHTMLEdit()
        Me.WinToolBarCommands = New Gui.Forms.WinToolbar()
        CType(Me.HtmlEditorControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'HtmlEditorControl
        '
        Me.HtmlEditorControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HtmlEditorControl.Enabled = True
        Me.HtmlEditorControl.Location = New System.Drawing.Point(8, 40)
        Me.HtmlEditorControl.Name = "HtmlEditorControl"
        ' The control's .resx is not among the sources: without it the editor starts from its own state.
        Try
            Me.HtmlEditorControl.OcxState = CType(resources.GetObject("HtmlEditorControl.OcxState"), System.Windows.Forms.AxHost.State)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
        Me.HtmlEditorControl.Size = New System.Drawing.Size(464, 400)
        Me.HtmlEditorControl.TabIndex = 2
        '
        'WinToolBarCommands
        '
        Me.WinToolBarCommands.Dock = System.Windows.Forms.DockStyle.Top
        Me.WinToolBarCommands.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinToolBarCommands.Location = New System.Drawing.Point(0, 0)
        Me.WinToolBarCommands.Name = "WinToolBarCommands"
        Me.WinToolBarCommands.Size = New System.Drawing.Size(480, 32)
        Me.WinToolBarCommands.TabIndex = 3
        '
        'UCHtmlEditor
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Controls.Add(Me.WinToolBarCommands)
        Me.Controls.Add(Me.HtmlEditorControl)
        Me.Name = "UCHtmlEditor"
        Me.Size = New System.Drawing.Size(480, 448)
        CType(Me.HtmlEditorControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
