<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormInformacionAntiguaXml
    Inherits Gui.Forms.WinForm

    'Form invalida a Dispose para limpiar la lista de componentes.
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

    Friend WithEvents UcHtmlEditorInfoHtmlAntigua As Generic.UtilityForms.UCHtmlEditor
    Protected Friend WithEvents buttonAceptar As Gui.Forms.WinButton
    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.UcHtmlEditorInfoHtmlAntigua = New Generic.UtilityForms.UCHtmlEditor
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.SuspendLayout()
        '
        'UcHtmlEditorInfoHtmlAntigua
        '
        Me.UcHtmlEditorInfoHtmlAntigua.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.UcHtmlEditorInfoHtmlAntigua.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.UcHtmlEditorInfoHtmlAntigua.Location = New System.Drawing.Point(0, 0)
        Me.UcHtmlEditorInfoHtmlAntigua.Name = "UcHtmlEditorInfoHtmlAntigua"
        Me.UcHtmlEditorInfoHtmlAntigua.Size = New System.Drawing.Size(784, 648)
        Me.UcHtmlEditorInfoHtmlAntigua.TabIndex = 1
        '
        'buttonAceptar
        '
        Me.buttonAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAceptar.Location = New System.Drawing.Point(640, 656)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.ResourceKeyForBgImage = Nothing
        Me.buttonAceptar.ResourceKeyForTooltip = Nothing
        Me.buttonAceptar.Size = New System.Drawing.Size(96, 24)
        Me.buttonAceptar.TabIndex = 2
        Me.buttonAceptar.Text = "Aceptar"
        '
        'FormInformacionAntiguaXml
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(784, 686)
        Me.Controls.Add(Me.buttonAceptar)
        Me.Controls.Add(Me.UcHtmlEditorInfoHtmlAntigua)
        Me.Name = "FormInformacionAntiguaXml"
        Me.Text = "FormInformacionAntiguaXml"
        Me.Controls.SetChildIndex(Me.UcHtmlEditorInfoHtmlAntigua, 0)
        Me.Controls.SetChildIndex(Me.buttonAceptar, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
