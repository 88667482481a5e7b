Imports Gui
Imports Gui.Forms
Imports Generic.UtilityForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormConfirmacionAvisado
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
    Friend WithEvents WinLabelDestinatario As Gui.Forms.WinLabel
    Friend WithEvents WinLabelMensaje As Gui.Forms.WinLabel
    Friend WithEvents WinLabelCanal As Gui.Forms.WinLabel
    Friend WithEvents WinLabelSerie As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxDestinatario As Gui.Forms.WinTextBox
    Friend WithEvents WinTextBoxSerie As Gui.Forms.WinTextBox
    Friend WithEvents WinTextBoxCanal As Gui.Forms.WinTextBox
    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Public WithEvents WinButtonConfirmar As Gui.Forms.WinButton
    Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Public WithEvents UcHtmlMensaje As Generic.UtilityForms.UCHtmlEditor
    Public WithEvents WinLabelPuedeEditarElAviso As Gui.Forms.WinLabel
    Private WithEvents buttonAceptar As Gui.Forms.WinButton
    Friend WithEvents RichTextVisualizador As System.Windows.Forms.RichTextBox

    'Requerido por el Diseñador de Windows Forms
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WinLabelDestinatario = New Gui.Forms.WinLabel
        Me.WinLabelMensaje = New Gui.Forms.WinLabel
        Me.WinLabelCanal = New Gui.Forms.WinLabel
        Me.WinLabelSerie = New Gui.Forms.WinLabel
        Me.WinTextBoxDestinatario = New Gui.Forms.WinTextBox
        Me.WinTextBoxSerie = New Gui.Forms.WinTextBox
        Me.WinTextBoxCanal = New Gui.Forms.WinTextBox
        Me.WinRoundPanel1 = New PanelRedondo
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.WinButtonConfirmar = New Gui.Forms.WinButton
        Me.WinButtonCancelar = New Gui.Forms.WinButton
        Me.WinLabelPuedeEditarElAviso = New Gui.Forms.WinLabel
        Me.RichTextVisualizador = New System.Windows.Forms.RichTextBox
        Me.pictureAdjuntos = New Gui.Forms.WinPictureBox
        Me.WinLabelAdjunto = New Gui.Forms.WinLabel
        Me.WinRoundPanel1.SuspendLayout()
        CType(Me.pictureAdjuntos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WinLabelDestinatario
        '
        Me.WinLabelDestinatario.AllowChangeColor = False
        Me.WinLabelDestinatario.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelDestinatario.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelDestinatario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelDestinatario.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelDestinatario.Location = New System.Drawing.Point(17, 16)
        Me.WinLabelDestinatario.Multiline = True
        Me.WinLabelDestinatario.Name = "WinLabelDestinatario"
        Me.WinLabelDestinatario.ReadOnly = True
        Me.WinLabelDestinatario.ResourceKeyForTooltip = Nothing
        Me.WinLabelDestinatario.Size = New System.Drawing.Size(100, 20)
        Me.WinLabelDestinatario.TabIndex = 0
        Me.WinLabelDestinatario.TabStop = False
        Me.WinLabelDestinatario.Text = "WinLabelDestinatario"
        '
        'WinLabelMensaje
        '
        Me.WinLabelMensaje.AllowChangeColor = False
        Me.WinLabelMensaje.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelMensaje.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelMensaje.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelMensaje.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelMensaje.Location = New System.Drawing.Point(16, 104)
        Me.WinLabelMensaje.Multiline = True
        Me.WinLabelMensaje.Name = "WinLabelMensaje"
        Me.WinLabelMensaje.ReadOnly = True
        Me.WinLabelMensaje.ResourceKeyForTooltip = Nothing
        Me.WinLabelMensaje.Size = New System.Drawing.Size(100, 20)
        Me.WinLabelMensaje.TabIndex = 2
        Me.WinLabelMensaje.TabStop = False
        Me.WinLabelMensaje.Text = "WinLabelMensaje"
        '
        'WinLabelCanal
        '
        Me.WinLabelCanal.AllowChangeColor = False
        Me.WinLabelCanal.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelCanal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelCanal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelCanal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelCanal.Location = New System.Drawing.Point(17, 70)
        Me.WinLabelCanal.Multiline = True
        Me.WinLabelCanal.Name = "WinLabelCanal"
        Me.WinLabelCanal.ReadOnly = True
        Me.WinLabelCanal.ResourceKeyForTooltip = Nothing
        Me.WinLabelCanal.Size = New System.Drawing.Size(100, 20)
        Me.WinLabelCanal.TabIndex = 3
        Me.WinLabelCanal.TabStop = False
        Me.WinLabelCanal.Text = "WinLabelCanal"
        '
        'WinLabelSerie
        '
        Me.WinLabelSerie.AllowChangeColor = False
        Me.WinLabelSerie.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelSerie.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelSerie.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelSerie.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelSerie.Location = New System.Drawing.Point(17, 43)
        Me.WinLabelSerie.Multiline = True
        Me.WinLabelSerie.Name = "WinLabelSerie"
        Me.WinLabelSerie.ReadOnly = True
        Me.WinLabelSerie.ResourceKeyForTooltip = Nothing
        Me.WinLabelSerie.Size = New System.Drawing.Size(100, 20)
        Me.WinLabelSerie.TabIndex = 4
        Me.WinLabelSerie.TabStop = False
        Me.WinLabelSerie.Text = "WinLabelSerie"
        '
        'WinTextBoxDestinatario
        '
        Me.WinTextBoxDestinatario.AllowChangeColor = False
        Me.WinTextBoxDestinatario.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxDestinatario.DecimalNumber = 0
        Me.WinTextBoxDestinatario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxDestinatario.Location = New System.Drawing.Point(124, 16)
        Me.WinTextBoxDestinatario.Name = "WinTextBoxDestinatario"
        Me.WinTextBoxDestinatario.NumberOfDecimalDigits = 2
        Me.WinTextBoxDestinatario.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxDestinatario.Size = New System.Drawing.Size(612, 24)
        Me.WinTextBoxDestinatario.StoreDecimalNumber = False
        Me.WinTextBoxDestinatario.TabIndex = 1
        '
        'WinTextBoxSerie
        '
        Me.WinTextBoxSerie.AllowChangeColor = False
        Me.WinTextBoxSerie.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxSerie.DecimalNumber = 0
        Me.WinTextBoxSerie.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxSerie.Location = New System.Drawing.Point(124, 43)
        Me.WinTextBoxSerie.Name = "WinTextBoxSerie"
        Me.WinTextBoxSerie.NumberOfDecimalDigits = 2
        Me.WinTextBoxSerie.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxSerie.Size = New System.Drawing.Size(261, 24)
        Me.WinTextBoxSerie.StoreDecimalNumber = False
        Me.WinTextBoxSerie.TabIndex = 2
        '
        'WinTextBoxCanal
        '
        Me.WinTextBoxCanal.AllowChangeColor = False
        Me.WinTextBoxCanal.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxCanal.DecimalNumber = 0
        Me.WinTextBoxCanal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxCanal.Location = New System.Drawing.Point(124, 70)
        Me.WinTextBoxCanal.Name = "WinTextBoxCanal"
        Me.WinTextBoxCanal.NumberOfDecimalDigits = 2
        Me.WinTextBoxCanal.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxCanal.Size = New System.Drawing.Size(261, 24)
        Me.WinTextBoxCanal.StoreDecimalNumber = False
        Me.WinTextBoxCanal.TabIndex = 3
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.buttonAceptar)
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonConfirmar)
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonCancelar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(408, 568)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(328, 40)
        Me.WinRoundPanel1.TabIndex = 11
        '
        'buttonAceptar
        '
        Me.buttonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAceptar.Location = New System.Drawing.Point(168, 8)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.ResourceKeyForBgImage = Nothing
        Me.buttonAceptar.ResourceKeyForTooltip = Nothing
        Me.buttonAceptar.Size = New System.Drawing.Size(75, 22)
        Me.buttonAceptar.TabIndex = 7
        Me.buttonAceptar.Text = "Aceptar"
        '
        'WinButtonConfirmar
        '
        Me.WinButtonConfirmar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonConfirmar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonConfirmar.Location = New System.Drawing.Point(8, 8)
        Me.WinButtonConfirmar.Name = "WinButtonConfirmar"
        Me.WinButtonConfirmar.ResourceKeyForBgImage = Nothing
        Me.WinButtonConfirmar.ResourceKeyForTooltip = Nothing
        Me.WinButtonConfirmar.Size = New System.Drawing.Size(152, 22)
        Me.WinButtonConfirmar.TabIndex = 5
        Me.WinButtonConfirmar.Text = "Confirmar- Dar por enviado"
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(248, 8)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(75, 22)
        Me.WinButtonCancelar.TabIndex = 6
        Me.WinButtonCancelar.Text = "Cancelar"
        '
        'WinLabelPuedeEditarElAviso
        '
        Me.WinLabelPuedeEditarElAviso.AllowChangeColor = False
        Me.WinLabelPuedeEditarElAviso.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelPuedeEditarElAviso.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelPuedeEditarElAviso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelPuedeEditarElAviso.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelPuedeEditarElAviso.Location = New System.Drawing.Point(124, 104)
        Me.WinLabelPuedeEditarElAviso.Multiline = True
        Me.WinLabelPuedeEditarElAviso.Name = "WinLabelPuedeEditarElAviso"
        Me.WinLabelPuedeEditarElAviso.ReadOnly = True
        Me.WinLabelPuedeEditarElAviso.ResourceKeyForTooltip = Nothing
        Me.WinLabelPuedeEditarElAviso.Size = New System.Drawing.Size(512, 20)
        Me.WinLabelPuedeEditarElAviso.TabIndex = 12
        Me.WinLabelPuedeEditarElAviso.TabStop = False
        Me.WinLabelPuedeEditarElAviso.Text = "WinLabel1"
        '
        'RichTextVisualizador
        '
        Me.RichTextVisualizador.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RichTextVisualizador.Location = New System.Drawing.Point(16, 128)
        Me.RichTextVisualizador.Name = "RichTextVisualizador"
        Me.RichTextVisualizador.Size = New System.Drawing.Size(744, 432)
        Me.RichTextVisualizador.TabIndex = 13
        Me.RichTextVisualizador.Text = ""
        '
        'pictureAdjuntos
        '
        Me.pictureAdjuntos.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pictureAdjuntos.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pictureAdjuntos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureAdjuntos.Location = New System.Drawing.Point(42, 574)
        Me.pictureAdjuntos.Name = "pictureAdjuntos"
        Me.pictureAdjuntos.ResourceKeyForTooltip = Nothing
        Me.pictureAdjuntos.Size = New System.Drawing.Size(21, 22)
        Me.pictureAdjuntos.TabIndex = 39
        Me.pictureAdjuntos.TabStop = False
        Me.pictureAdjuntos.Visible = False
        '
        'WinLabelAdjunto
        '
        Me.WinLabelAdjunto.AllowChangeColor = False
        Me.WinLabelAdjunto.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.WinLabelAdjunto.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelAdjunto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelAdjunto.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLabelAdjunto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelAdjunto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelAdjunto.Location = New System.Drawing.Point(60, 574)
        Me.WinLabelAdjunto.Multiline = True
        Me.WinLabelAdjunto.Name = "WinLabelAdjunto"
        Me.WinLabelAdjunto.ReadOnly = True
        Me.WinLabelAdjunto.ResourceKeyForTooltip = Nothing
        Me.WinLabelAdjunto.Size = New System.Drawing.Size(76, 20)
        Me.WinLabelAdjunto.TabIndex = 40
        Me.WinLabelAdjunto.TabStop = False
        Me.WinLabelAdjunto.Text = "Adjuntos"
        Me.WinLabelAdjunto.Visible = False
        '
        'FormConfirmacionAvisado
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(778, 664)
        Me.ControlBox = False
        Me.Controls.Add(Me.pictureAdjuntos)
        Me.Controls.Add(Me.WinLabelAdjunto)
        Me.Controls.Add(Me.WinLabelPuedeEditarElAviso)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.WinTextBoxCanal)
        Me.Controls.Add(Me.WinTextBoxSerie)
        Me.Controls.Add(Me.WinTextBoxDestinatario)
        Me.Controls.Add(Me.WinLabelSerie)
        Me.Controls.Add(Me.WinLabelCanal)
        Me.Controls.Add(Me.WinLabelMensaje)
        Me.Controls.Add(Me.WinLabelDestinatario)
        Me.Controls.Add(Me.RichTextVisualizador)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormConfirmacionAvisado"
        Me.Text = "FormConfirmacionAvisado"
        Me.Controls.SetChildIndex(Me.RichTextVisualizador, 0)
        Me.Controls.SetChildIndex(Me.WinLabelDestinatario, 0)
        Me.Controls.SetChildIndex(Me.WinLabelMensaje, 0)
        Me.Controls.SetChildIndex(Me.WinLabelCanal, 0)
        Me.Controls.SetChildIndex(Me.WinLabelSerie, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxDestinatario, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxSerie, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxCanal, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.WinLabelPuedeEditarElAviso, 0)
        Me.Controls.SetChildIndex(Me.WinLabelAdjunto, 0)
        Me.Controls.SetChildIndex(Me.pictureAdjuntos, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        CType(Me.pictureAdjuntos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pictureAdjuntos As Gui.Forms.WinPictureBox
    Friend WithEvents WinLabelAdjunto As Gui.Forms.WinLabel
End Class
