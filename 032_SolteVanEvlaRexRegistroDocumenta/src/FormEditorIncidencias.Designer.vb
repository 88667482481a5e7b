<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormEditorIncidencias
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    Friend WithEvents UCHtmlEditTextoIncidencia As Generic.UtilityForms.UCHtmlEditor
    Friend WithEvents btnCancelar As Gui.Forms.WinButton
    Friend WithEvents RichTextIncidencias As System.Windows.Forms.RichTextBox
    Friend WithEvents btnAceptar As Gui.Forms.WinButton

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormEditorIncidencias))
        Me.btnCancelar = New Gui.Forms.WinButton()
        Me.RichTextIncidencias = New System.Windows.Forms.RichTextBox()
        Me.UCHtmlEditTextoIncidencia = New Generic.UtilityForms.UCHtmlEditor()
        Me.btnAceptar = New Gui.Forms.WinButton()
        Me.SuspendLayout()
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnCancelar.Location = New System.Drawing.Point(470, 374)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.ResourceKeyForBgImage = Nothing
        Me.btnCancelar.ResourceKeyForTooltip = Nothing
        Me.btnCancelar.Size = New System.Drawing.Size(154, 26)
        Me.btnCancelar.TabIndex = 1
        Me.btnCancelar.Text = "Cancelar"
        '
        'RichTextIncidencias
        '
        Me.RichTextIncidencias.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichTextIncidencias.Location = New System.Drawing.Point(6, 6)
        Me.RichTextIncidencias.Name = "RichTextIncidencias"
        Me.RichTextIncidencias.Size = New System.Drawing.Size(744, 359)
        Me.RichTextIncidencias.TabIndex = 1
        Me.RichTextIncidencias.Text = ""
        '
        'UCHtmlEditTextoIncidencia
        '
        Me.UCHtmlEditTextoIncidencia.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UCHtmlEditTextoIncidencia.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.UCHtmlEditTextoIncidencia.Location = New System.Drawing.Point(6, 6)
        Me.UCHtmlEditTextoIncidencia.Name = "UCHtmlEditTextoIncidencia"
        Me.UCHtmlEditTextoIncidencia.Size = New System.Drawing.Size(744, 359)
        Me.UCHtmlEditTextoIncidencia.TabIndex = 4
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnAceptar.Location = New System.Drawing.Point(288, 374)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.ResourceKeyForBgImage = Nothing
        Me.btnAceptar.ResourceKeyForTooltip = Nothing
        Me.btnAceptar.Size = New System.Drawing.Size(154, 26)
        Me.btnAceptar.TabIndex = 3
        Me.btnAceptar.Text = "Aceptar"
        '
        'FormEditorIncidencias
        '
        Me.AcceptButton = Me.btnAceptar
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(759, 411)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.RichTextIncidencias)
        Me.Controls.Add(Me.UCHtmlEditTextoIncidencia)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormEditorIncidencias"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Editor Incidencias"
        Me.Controls.SetChildIndex(Me.UCHtmlEditTextoIncidencia, 0)
        Me.Controls.SetChildIndex(Me.RichTextIncidencias, 0)
        Me.Controls.SetChildIndex(Me.btnCancelar, 0)
        Me.Controls.SetChildIndex(Me.btnAceptar, 0)
        Me.ResumeLayout(False)

    End Sub
End Class
