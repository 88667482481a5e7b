Partial Class FormComunicacionesVisado
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    Friend WithEvents panelBotones As PanelRedondo
    Friend WithEvents btnCancelar As Gui.Forms.WinButton
    Friend WithEvents btnAceptar As Gui.Forms.WinButton
    Friend WithEvents chkRevisada As Gui.Forms.WinCheckBox
    Friend WithEvents UCHtmlEditTextoIncidencia As Generic.UtilityForms.UCHtmlEditor
    Friend WithEvents LabelIncidenciasActivas As Gui.Forms.WinLabel
    Friend WithEvents labelDocumentosModificados As Gui.Forms.WinLabel
    Friend WithEvents UCHtmlEditTextoComunicacionArchivo As Generic.UtilityForms.UCHtmlEditor
    Friend WithEvents labelModificaciones As Gui.Forms.WinLabel
    Friend WithEvents labelEnSuCaso As Gui.Forms.WinLabel
    Friend WithEvents labelDescripcionExplicacion As Gui.Forms.WinLabel
    Friend WithEvents checkedListMotivos As System.Windows.Forms.CheckedListBox
    Friend WithEvents labelMotivos As Gui.Forms.WinLabel
    Friend WithEvents labelAclaracion As Gui.Forms.WinLabel
    Friend WithEvents UCHtmlEditTextoComunicacionVisadoUrgente As Generic.UtilityForms.UCHtmlEditor
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Labelquseacompanan As Gui.Forms.WinLabel
    Friend WithEvents WinLabel1 As Gui.Forms.WinLabel
    Friend WithEvents LabelArchivos As Gui.Forms.WinLabel
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.UCHtmlEditTextoComunicacionArchivo = New Generic.UtilityForms.UCHtmlEditor()
        Me.chkRevisada = New Gui.Forms.WinCheckBox()
        Me.LabelIncidenciasActivas = New Gui.Forms.WinLabel()
        Me.UCHtmlEditTextoIncidencia = New Generic.UtilityForms.UCHtmlEditor()
        Me.labelDocumentosModificados = New Gui.Forms.WinLabel()
        Me.UCHtmlEditTextoComunicacionVisadoUrgente = New Generic.UtilityForms.UCHtmlEditor()
        Me.labelModificaciones = New Gui.Forms.WinLabel()
        Me.labelEnSuCaso = New Gui.Forms.WinLabel()
        Me.LabelArchivos = New Gui.Forms.WinLabel()
        Me.labelDescripcionExplicacion = New Gui.Forms.WinLabel()
        Me.checkedListMotivos = New System.Windows.Forms.CheckedListBox()
        Me.labelMotivos = New Gui.Forms.WinLabel()
        Me.labelAclaracion = New Gui.Forms.WinLabel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Labelquseacompanan = New Gui.Forms.WinLabel()
        Me.WinLabel1 = New Gui.Forms.WinLabel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.panelBotones = New SolteVan.EvlaRex.PanelRedondo()
        Me.btnCancelar = New Gui.Forms.WinButton()
        Me.btnAceptar = New Gui.Forms.WinButton()
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'UCHtmlEditTextoComunicacionArchivo
        '
        Me.UCHtmlEditTextoComunicacionArchivo.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.UCHtmlEditTextoComunicacionArchivo.Location = New System.Drawing.Point(288, 24)
        Me.UCHtmlEditTextoComunicacionArchivo.Name = "UCHtmlEditTextoComunicacionArchivo"
        Me.UCHtmlEditTextoComunicacionArchivo.Size = New System.Drawing.Size(510, 250)
        Me.UCHtmlEditTextoComunicacionArchivo.TabIndex = 0
        '
        'chkRevisada
        '
        Me.chkRevisada.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkRevisada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.chkRevisada.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.chkRevisada.Location = New System.Drawing.Point(512, 304)
        Me.chkRevisada.Name = "chkRevisada"
        Me.chkRevisada.ResourceKeyForTooltip = Nothing
        Me.chkRevisada.Size = New System.Drawing.Size(104, 24)
        Me.chkRevisada.TabIndex = 6
        Me.chkRevisada.Text = "Revisada"
        '
        'LabelIncidenciasActivas
        '
        Me.LabelIncidenciasActivas.AllowChangeColor = False
        Me.LabelIncidenciasActivas.BackColor = System.Drawing.SystemColors.Window
        Me.LabelIncidenciasActivas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelIncidenciasActivas.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelIncidenciasActivas.Location = New System.Drawing.Point(16, 344)
        Me.LabelIncidenciasActivas.Multiline = True
        Me.LabelIncidenciasActivas.Name = "LabelIncidenciasActivas"
        Me.LabelIncidenciasActivas.ReadOnly = True
        Me.LabelIncidenciasActivas.ResourceKeyForTooltip = Nothing
        Me.LabelIncidenciasActivas.Size = New System.Drawing.Size(240, 16)
        Me.LabelIncidenciasActivas.TabIndex = 8
        Me.LabelIncidenciasActivas.TabStop = False
        Me.LabelIncidenciasActivas.Text = "Incidencias/Observaciones activas"
        '
        'UCHtmlEditTextoIncidencia
        '
        Me.UCHtmlEditTextoIncidencia.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.UCHtmlEditTextoIncidencia.Location = New System.Drawing.Point(8, 336)
        Me.UCHtmlEditTextoIncidencia.Name = "UCHtmlEditTextoIncidencia"
        Me.UCHtmlEditTextoIncidencia.Size = New System.Drawing.Size(792, 312)
        Me.UCHtmlEditTextoIncidencia.TabIndex = 4
        '
        'labelDocumentosModificados
        '
        Me.labelDocumentosModificados.AllowChangeColor = False
        Me.labelDocumentosModificados.BackColor = System.Drawing.SystemColors.Window
        Me.labelDocumentosModificados.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDocumentosModificados.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelDocumentosModificados.Location = New System.Drawing.Point(296, 8)
        Me.labelDocumentosModificados.Multiline = True
        Me.labelDocumentosModificados.Name = "labelDocumentosModificados"
        Me.labelDocumentosModificados.ReadOnly = True
        Me.labelDocumentosModificados.ResourceKeyForTooltip = Nothing
        Me.labelDocumentosModificados.Size = New System.Drawing.Size(378, 16)
        Me.labelDocumentosModificados.TabIndex = 9
        Me.labelDocumentosModificados.TabStop = False
        Me.labelDocumentosModificados.Text = "Descripción Documentacion modificada o adicional"
        '
        'UCHtmlEditTextoComunicacionVisadoUrgente
        '
        Me.UCHtmlEditTextoComunicacionVisadoUrgente.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.UCHtmlEditTextoComunicacionVisadoUrgente.Location = New System.Drawing.Point(288, 24)
        Me.UCHtmlEditTextoComunicacionVisadoUrgente.Name = "UCHtmlEditTextoComunicacionVisadoUrgente"
        Me.UCHtmlEditTextoComunicacionVisadoUrgente.Size = New System.Drawing.Size(512, 250)
        Me.UCHtmlEditTextoComunicacionVisadoUrgente.TabIndex = 10
        Me.UCHtmlEditTextoComunicacionVisadoUrgente.Visible = False
        '
        'labelModificaciones
        '
        Me.labelModificaciones.AllowChangeColor = False
        Me.labelModificaciones.BackColor = System.Drawing.SystemColors.Window
        Me.labelModificaciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelModificaciones.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelModificaciones.Location = New System.Drawing.Point(296, 174)
        Me.labelModificaciones.Multiline = True
        Me.labelModificaciones.Name = "labelModificaciones"
        Me.labelModificaciones.ReadOnly = True
        Me.labelModificaciones.ResourceKeyForTooltip = Nothing
        Me.labelModificaciones.Size = New System.Drawing.Size(192, 16)
        Me.labelModificaciones.TabIndex = 11
        Me.labelModificaciones.TabStop = False
        Me.labelModificaciones.Text = "Breve descripción de los cambios:"
        Me.labelModificaciones.Visible = False
        '
        'labelEnSuCaso
        '
        Me.labelEnSuCaso.AllowChangeColor = False
        Me.labelEnSuCaso.BackColor = System.Drawing.SystemColors.Window
        Me.labelEnSuCaso.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEnSuCaso.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelEnSuCaso.Location = New System.Drawing.Point(488, 176)
        Me.labelEnSuCaso.Multiline = True
        Me.labelEnSuCaso.Name = "labelEnSuCaso"
        Me.labelEnSuCaso.ReadOnly = True
        Me.labelEnSuCaso.ResourceKeyForTooltip = Nothing
        Me.labelEnSuCaso.Size = New System.Drawing.Size(129, 16)
        Me.labelEnSuCaso.TabIndex = 12
        Me.labelEnSuCaso.TabStop = False
        Me.labelEnSuCaso.Text = "(en su caso)"
        Me.labelEnSuCaso.Visible = False
        '
        'LabelArchivos
        '
        Me.LabelArchivos.AllowChangeColor = False
        Me.LabelArchivos.BackColor = System.Drawing.SystemColors.Window
        Me.LabelArchivos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelArchivos.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelArchivos.Location = New System.Drawing.Point(296, 38)
        Me.LabelArchivos.Multiline = True
        Me.LabelArchivos.Name = "LabelArchivos"
        Me.LabelArchivos.ReadOnly = True
        Me.LabelArchivos.ResourceKeyForTooltip = Nothing
        Me.LabelArchivos.Size = New System.Drawing.Size(56, 16)
        Me.LabelArchivos.TabIndex = 13
        Me.LabelArchivos.TabStop = False
        Me.LabelArchivos.Text = "Archivos:"
        Me.LabelArchivos.Visible = False
        '
        'labelDescripcionExplicacion
        '
        Me.labelDescripcionExplicacion.AllowChangeColor = False
        Me.labelDescripcionExplicacion.BackColor = System.Drawing.SystemColors.Window
        Me.labelDescripcionExplicacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDescripcionExplicacion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelDescripcionExplicacion.Location = New System.Drawing.Point(350, 40)
        Me.labelDescripcionExplicacion.Multiline = True
        Me.labelDescripcionExplicacion.Name = "labelDescripcionExplicacion"
        Me.labelDescripcionExplicacion.ReadOnly = True
        Me.labelDescripcionExplicacion.ResourceKeyForTooltip = Nothing
        Me.labelDescripcionExplicacion.Size = New System.Drawing.Size(448, 16)
        Me.labelDescripcionExplicacion.TabIndex = 14
        Me.labelDescripcionExplicacion.TabStop = False
        Me.labelDescripcionExplicacion.Text = "(en su caso)"
        Me.labelDescripcionExplicacion.Visible = False
        '
        'checkedListMotivos
        '
        Me.checkedListMotivos.CheckOnClick = True
        Me.checkedListMotivos.Location = New System.Drawing.Point(16, 64)
        Me.checkedListMotivos.Name = "checkedListMotivos"
        Me.checkedListMotivos.Size = New System.Drawing.Size(264, 199)
        Me.checkedListMotivos.TabIndex = 28
        '
        'labelMotivos
        '
        Me.labelMotivos.AllowChangeColor = False
        Me.labelMotivos.BackColor = System.Drawing.SystemColors.Window
        Me.labelMotivos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMotivos.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelMotivos.Location = New System.Drawing.Point(16, 40)
        Me.labelMotivos.Multiline = True
        Me.labelMotivos.Name = "labelMotivos"
        Me.labelMotivos.ReadOnly = True
        Me.labelMotivos.ResourceKeyForTooltip = Nothing
        Me.labelMotivos.Size = New System.Drawing.Size(249, 16)
        Me.labelMotivos.TabIndex = 29
        Me.labelMotivos.TabStop = False
        Me.labelMotivos.Text = "Motivo da solicitude"
        '
        'labelAclaracion
        '
        Me.labelAclaracion.AllowChangeColor = False
        Me.labelAclaracion.BackColor = System.Drawing.SystemColors.Window
        Me.labelAclaracion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAclaracion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelAclaracion.Location = New System.Drawing.Point(16, 274)
        Me.labelAclaracion.Multiline = True
        Me.labelAclaracion.Name = "labelAclaracion"
        Me.labelAclaracion.ReadOnly = True
        Me.labelAclaracion.ResourceKeyForTooltip = Nothing
        Me.labelAclaracion.Size = New System.Drawing.Size(611, 54)
        Me.labelAclaracion.TabIndex = 31
        Me.labelAclaracion.TabStop = False
        Me.labelAclaracion.Text = "* Unha vez cubertos os campos non é necesario anexar a Solicitude de Visado na car" & _
            "peta Buzón Tortafen"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(288, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(2, 268)
        Me.GroupBox1.TabIndex = 32
        Me.GroupBox1.TabStop = False
        '
        'Labelquseacompanan
        '
        Me.Labelquseacompanan.AllowChangeColor = False
        Me.Labelquseacompanan.BackColor = System.Drawing.SystemColors.Window
        Me.Labelquseacompanan.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labelquseacompanan.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Labelquseacompanan.Location = New System.Drawing.Point(680, 10)
        Me.Labelquseacompanan.Multiline = True
        Me.Labelquseacompanan.Name = "Labelquseacompanan"
        Me.Labelquseacompanan.ReadOnly = True
        Me.Labelquseacompanan.ResourceKeyForTooltip = Nothing
        Me.Labelquseacompanan.Size = New System.Drawing.Size(96, 16)
        Me.Labelquseacompanan.TabIndex = 33
        Me.Labelquseacompanan.TabStop = False
        Me.Labelquseacompanan.Text = "(en su caso)"
        '
        'WinLabel1
        '
        Me.WinLabel1.AllowChangeColor = False
        Me.WinLabel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabel1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabel1.Location = New System.Drawing.Point(536, 16)
        Me.WinLabel1.Multiline = True
        Me.WinLabel1.Name = "WinLabel1"
        Me.WinLabel1.ReadOnly = True
        Me.WinLabel1.ResourceKeyForTooltip = Nothing
        Me.WinLabel1.Size = New System.Drawing.Size(129, 16)
        Me.WinLabel1.TabIndex = 0
        Me.WinLabel1.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(16, 336)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(776, 2)
        Me.GroupBox2.TabIndex = 34
        Me.GroupBox2.TabStop = False
        '
        'panelBotones
        '
        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.btnCancelar)
        Me.panelBotones.Controls.Add(Me.btnAceptar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(650, 278)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(136, 38)
        Me.panelBotones.TabIndex = 1
        '
        'btnCancelar
        '
        Me.btnCancelar.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnCancelar.Location = New System.Drawing.Point(71, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.ResourceKeyForBgImage = Nothing
        Me.btnCancelar.ResourceKeyForTooltip = Nothing
        Me.btnCancelar.Size = New System.Drawing.Size(57, 24)
        Me.btnCancelar.TabIndex = 3
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = False
        '
        'btnAceptar
        '
        Me.btnAceptar.BackColor = System.Drawing.SystemColors.Control
        Me.btnAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.ResourceKeyForBgImage = Nothing
        Me.btnAceptar.ResourceKeyForTooltip = Nothing
        Me.btnAceptar.Size = New System.Drawing.Size(57, 24)
        Me.btnAceptar.TabIndex = 2
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = False
        '
        'FormComunicacionesVisado
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(810, 332)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.labelDescripcionExplicacion)
        Me.Controls.Add(Me.chkRevisada)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Labelquseacompanan)
        Me.Controls.Add(Me.labelAclaracion)
        Me.Controls.Add(Me.labelDocumentosModificados)
        Me.Controls.Add(Me.labelMotivos)
        Me.Controls.Add(Me.LabelIncidenciasActivas)
        Me.Controls.Add(Me.UCHtmlEditTextoIncidencia)
        Me.Controls.Add(Me.labelModificaciones)
        Me.Controls.Add(Me.labelEnSuCaso)
        Me.Controls.Add(Me.checkedListMotivos)
        Me.Controls.Add(Me.UCHtmlEditTextoComunicacionVisadoUrgente)
        Me.Controls.Add(Me.UCHtmlEditTextoComunicacionArchivo)
        Me.Controls.Add(Me.LabelArchivos)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormComunicacionesVisado"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Comunicaciones de visado"
        Me.Controls.SetChildIndex(Me.LabelArchivos, 0)
        Me.Controls.SetChildIndex(Me.UCHtmlEditTextoComunicacionArchivo, 0)
        Me.Controls.SetChildIndex(Me.UCHtmlEditTextoComunicacionVisadoUrgente, 0)
        Me.Controls.SetChildIndex(Me.checkedListMotivos, 0)
        Me.Controls.SetChildIndex(Me.labelEnSuCaso, 0)
        Me.Controls.SetChildIndex(Me.labelModificaciones, 0)
        Me.Controls.SetChildIndex(Me.UCHtmlEditTextoIncidencia, 0)
        Me.Controls.SetChildIndex(Me.LabelIncidenciasActivas, 0)
        Me.Controls.SetChildIndex(Me.labelMotivos, 0)
        Me.Controls.SetChildIndex(Me.labelDocumentosModificados, 0)
        Me.Controls.SetChildIndex(Me.labelAclaracion, 0)
        Me.Controls.SetChildIndex(Me.Labelquseacompanan, 0)
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        Me.Controls.SetChildIndex(Me.GroupBox2, 0)
        Me.Controls.SetChildIndex(Me.chkRevisada, 0)
        Me.Controls.SetChildIndex(Me.labelDescripcionExplicacion, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
