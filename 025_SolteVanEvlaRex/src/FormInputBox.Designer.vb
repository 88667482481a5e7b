<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormInputBox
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

    Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents WinLabelPregunta As Gui.Forms.WinLabel
    Friend WithEvents TextBoxRespuesta As System.Windows.Forms.TextBox
    Public WithEvents WinPictureBoxEncabezado As Gui.Forms.WinPictureBox
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormInputBox))
        Me.WinLabelPregunta = New Gui.Forms.WinLabel
        Me.TextBoxRespuesta = New System.Windows.Forms.TextBox
        Me.WinButtonAceptar = New Gui.Forms.WinButton
        Me.WinButtonCancelar = New Gui.Forms.WinButton
        Me.WinPictureBoxEncabezado = New Gui.Forms.WinPictureBox
        CType(Me.WinPictureBoxEncabezado, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WinLabelPregunta
        '
        Me.WinLabelPregunta.AllowChangeColor = False
        Me.WinLabelPregunta.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinLabelPregunta.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelPregunta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelPregunta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelPregunta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelPregunta.Location = New System.Drawing.Point(8, 64)
        Me.WinLabelPregunta.Multiline = True
        Me.WinLabelPregunta.Name = "WinLabelPregunta"
        Me.WinLabelPregunta.ReadOnly = True
        Me.WinLabelPregunta.ResourceKeyForTooltip = Nothing
        Me.WinLabelPregunta.Size = New System.Drawing.Size(312, 64)
        Me.WinLabelPregunta.TabIndex = 0
        Me.WinLabelPregunta.TabStop = False
        Me.WinLabelPregunta.Text = "Introduzca el nombre para el nuevo texto:"
        '
        'TextBoxRespuesta
        '
        Me.TextBoxRespuesta.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxRespuesta.Location = New System.Drawing.Point(8, 128)
        Me.TextBoxRespuesta.Name = "TextBoxRespuesta"
        Me.TextBoxRespuesta.Size = New System.Drawing.Size(312, 20)
        Me.TextBoxRespuesta.TabIndex = 1
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinButtonAceptar.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(104, 160)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(90, 25)
        Me.WinButtonAceptar.TabIndex = 2
        Me.WinButtonAceptar.Text = "Aceptar"
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinButtonCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(208, 160)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(90, 25)
        Me.WinButtonCancelar.TabIndex = 3
        Me.WinButtonCancelar.Text = "Cancelar"
        '
        'WinPictureBoxEncabezado
        '
        Me.WinPictureBoxEncabezado.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinPictureBoxEncabezado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPictureBoxEncabezado.Location = New System.Drawing.Point(-115, -10)
        Me.WinPictureBoxEncabezado.Name = "WinPictureBoxEncabezado"
        Me.WinPictureBoxEncabezado.ResourceKeyForTooltip = Nothing
        Me.WinPictureBoxEncabezado.Size = New System.Drawing.Size(515, 65)
        Me.WinPictureBoxEncabezado.TabIndex = 27
        Me.WinPictureBoxEncabezado.TabStop = False
        '
        'FormInputBox
        '
        Me.AcceptButton = Me.WinButtonAceptar
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.WinButtonCancelar
        Me.ClientSize = New System.Drawing.Size(330, 192)
        Me.ControlBox = False
        Me.Controls.Add(Me.WinPictureBoxEncabezado)
        Me.Controls.Add(Me.TextBoxRespuesta)
        Me.Controls.Add(Me.WinLabelPregunta)
        Me.Controls.Add(Me.WinButtonCancelar)
        Me.Controls.Add(Me.WinButtonAceptar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        ' The form's .resx is not among the sources: without it the form keeps the default icon.
        Try
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
        Me.Name = "FormInputBox"
        Me.Text = "Entrada de datos"
        Me.Controls.SetChildIndex(Me.WinButtonAceptar, 0)
        Me.Controls.SetChildIndex(Me.WinButtonCancelar, 0)
        Me.Controls.SetChildIndex(Me.WinLabelPregunta, 0)
        Me.Controls.SetChildIndex(Me.TextBoxRespuesta, 0)
        Me.Controls.SetChildIndex(Me.WinPictureBoxEncabezado, 0)
        CType(Me.WinPictureBoxEncabezado, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
