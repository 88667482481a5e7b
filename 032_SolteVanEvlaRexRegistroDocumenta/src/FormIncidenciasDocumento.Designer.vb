Option Strict Off
Option Explicit On 

Partial Public Class FormIncidenciasDocumento

#Region "Declaraciones Automáticas de Windows "

    ' Form reemplaza al método Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents labelIncidencia As Gui.Forms.WinLabel
    Friend WithEvents labelTextoIncidencia As Gui.Forms.WinLabel
    Friend WithEvents comboTreeIncidencia As Gui.Forms.WinComboTree
    Friend WithEvents labelIncidenciasSeleccionadas As Gui.Forms.WinLabel
    Friend WithEvents listViewIncidencias As Gui.Forms.WinListView
    Friend WithEvents UCHtmlEditTextoIncidencia As Generic.UtilityForms.UCHtmlEditor
    Protected Friend WithEvents buttonAceptar As Gui.Forms.WinButton
    Protected Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Protected Friend WithEvents panelBotones As PanelRedondo
    Protected Friend WithEvents buttonEliminar As Gui.Forms.WinButton
    Protected Friend WithEvents buttonActualizar As Gui.Forms.WinButton
    Protected Friend WithEvents buttonAniadir As Gui.Forms.WinButton
    Protected Friend WithEvents butonActivar As Gui.Forms.WinButton
    Protected Friend WithEvents butonDesactivar As Gui.Forms.WinButton
    Friend WithEvents RichTextVisualizador As System.Windows.Forms.RichTextBox
    Friend WithEvents labelRetencion As Gui.Forms.WinLabel
    Friend WithEvents pictureRetencion As Gui.Forms.WinPictureBox
#End Region

#Region "InitializeComponent"
    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse usando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.labelIncidencia = New Gui.Forms.WinLabel
        Me.comboTreeIncidencia = New Gui.Forms.WinComboTree
        Me.labelTextoIncidencia = New Gui.Forms.WinLabel
        Me.labelIncidenciasSeleccionadas = New Gui.Forms.WinLabel
        Me.panelBotones = New SolteVan.EvlaRex.PanelRedondo
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.buttonEliminar = New Gui.Forms.WinButton
        Me.buttonActualizar = New Gui.Forms.WinButton
        Me.buttonAniadir = New Gui.Forms.WinButton
        Me.listViewIncidencias = New Gui.Forms.WinListView
        Me.butonActivar = New Gui.Forms.WinButton
        Me.butonDesactivar = New Gui.Forms.WinButton
        Me.RichTextVisualizador = New System.Windows.Forms.RichTextBox
        Me.labelRetencion = New Gui.Forms.WinLabel
        Me.pictureRetencion = New Gui.Forms.WinPictureBox
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'labelIncidencia
        '
        Me.labelIncidencia.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelIncidencia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelIncidencia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelIncidencia.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelIncidencia.Location = New System.Drawing.Point(8, 16)
        Me.labelIncidencia.Multiline = True
        Me.labelIncidencia.Name = "labelIncidencia"
        Me.labelIncidencia.ReadOnly = True
        Me.labelIncidencia.ResourceKeyForTooltip = Nothing
        Me.labelIncidencia.Size = New System.Drawing.Size(96, 24)
        Me.labelIncidencia.TabIndex = 1
        Me.labelIncidencia.TabStop = False
        Me.labelIncidencia.Text = "Incidencia"
        '
        'comboTreeIncidencia
        '
        Me.comboTreeIncidencia.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboTreeIncidencia.AutoComplete = False
        Me.comboTreeIncidencia.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.comboTreeIncidencia.CollapseItemsOnDropDown = False
        Me.comboTreeIncidencia.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboTreeIncidencia.DisplayMember = Nothing
        Me.comboTreeIncidencia.DropDownHeight = 400
        Me.comboTreeIncidencia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTreeIncidencia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTreeIncidencia.Location = New System.Drawing.Point(16, 40)
        Me.comboTreeIncidencia.Name = "comboTreeIncidencia"
        Me.comboTreeIncidencia.ResourceKeyForTooltip = Nothing
        Me.comboTreeIncidencia.Size = New System.Drawing.Size(768, 24)
        Me.comboTreeIncidencia.TabIndex = 2
        Me.comboTreeIncidencia.ValueMember = Nothing
        '
        'labelTextoIncidencia
        '
        Me.labelTextoIncidencia.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelTextoIncidencia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTextoIncidencia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTextoIncidencia.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelTextoIncidencia.Location = New System.Drawing.Point(8, 80)
        Me.labelTextoIncidencia.Multiline = True
        Me.labelTextoIncidencia.Name = "labelTextoIncidencia"
        Me.labelTextoIncidencia.ReadOnly = True
        Me.labelTextoIncidencia.ResourceKeyForTooltip = Nothing
        Me.labelTextoIncidencia.Size = New System.Drawing.Size(152, 20)
        Me.labelTextoIncidencia.TabIndex = 3
        Me.labelTextoIncidencia.TabStop = False
        Me.labelTextoIncidencia.Text = "Texto de la incidencia"
        '
        'labelIncidenciasSeleccionadas
        '
        Me.labelIncidenciasSeleccionadas.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelIncidenciasSeleccionadas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelIncidenciasSeleccionadas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelIncidenciasSeleccionadas.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelIncidenciasSeleccionadas.Location = New System.Drawing.Point(8, 376)
        Me.labelIncidenciasSeleccionadas.Multiline = True
        Me.labelIncidenciasSeleccionadas.Name = "labelIncidenciasSeleccionadas"
        Me.labelIncidenciasSeleccionadas.ReadOnly = True
        Me.labelIncidenciasSeleccionadas.ResourceKeyForTooltip = Nothing
        Me.labelIncidenciasSeleccionadas.Size = New System.Drawing.Size(152, 16)
        Me.labelIncidenciasSeleccionadas.TabIndex = 5
        Me.labelIncidenciasSeleccionadas.TabStop = False
        Me.labelIncidenciasSeleccionadas.Text = "Incidencias añadidas"
        '
        'panelBotones
        '
        Me.panelBotones.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Controls.Add(Me.buttonAceptar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(624, 512)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(216, 40)
        Me.panelBotones.TabIndex = 7
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(88, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(72, 24)
        Me.buttonCancelar.TabIndex = 1
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonAceptar
        '
        Me.buttonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAceptar.Location = New System.Drawing.Point(8, 8)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.ResourceKeyForBgImage = Nothing
        Me.buttonAceptar.ResourceKeyForTooltip = Nothing
        Me.buttonAceptar.Size = New System.Drawing.Size(72, 24)
        Me.buttonAceptar.TabIndex = 0
        Me.buttonAceptar.Text = "Aceptar"
        '
        'buttonEliminar
        '
        Me.buttonEliminar.Enabled = False
        Me.buttonEliminar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonEliminar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonEliminar.Location = New System.Drawing.Point(712, 368)
        Me.buttonEliminar.Name = "buttonEliminar"
        Me.buttonEliminar.ResourceKeyForBgImage = Nothing
        Me.buttonEliminar.ResourceKeyForTooltip = Nothing
        Me.buttonEliminar.Size = New System.Drawing.Size(72, 24)
        Me.buttonEliminar.TabIndex = 9
        Me.buttonEliminar.Text = "Eliminar"
        '
        'buttonActualizar
        '
        Me.buttonActualizar.Enabled = False
        Me.buttonActualizar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonActualizar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonActualizar.Location = New System.Drawing.Point(632, 368)
        Me.buttonActualizar.Name = "buttonActualizar"
        Me.buttonActualizar.ResourceKeyForBgImage = Nothing
        Me.buttonActualizar.ResourceKeyForTooltip = Nothing
        Me.buttonActualizar.Size = New System.Drawing.Size(72, 24)
        Me.buttonActualizar.TabIndex = 10
        Me.buttonActualizar.Text = "Actualizar"
        '
        'buttonAniadir
        '
        Me.buttonAniadir.Enabled = False
        Me.buttonAniadir.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAniadir.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAniadir.Location = New System.Drawing.Point(392, 368)
        Me.buttonAniadir.Name = "buttonAniadir"
        Me.buttonAniadir.ResourceKeyForBgImage = Nothing
        Me.buttonAniadir.ResourceKeyForTooltip = Nothing
        Me.buttonAniadir.Size = New System.Drawing.Size(72, 24)
        Me.buttonAniadir.TabIndex = 11
        Me.buttonAniadir.Text = "Añadir"
        '
        'listViewIncidencias
        '
        Me.listViewIncidencias.AllowColumnReorder = True
        Me.listViewIncidencias.FullRowSelect = True
        Me.listViewIncidencias.HideSelection = False
        Me.listViewIncidencias.Location = New System.Drawing.Point(96, 400)
        Me.listViewIncidencias.Name = "listViewIncidencias"
        Me.listViewIncidencias.ResourceKeyForToolTip = Nothing
        Me.listViewIncidencias.ShowHandCursor = False
        Me.listViewIncidencias.Size = New System.Drawing.Size(688, 110)
        Me.listViewIncidencias.TabIndex = 12
        Me.listViewIncidencias.View = System.Windows.Forms.View.Details
        '
        'butonActivar
        '
        Me.butonActivar.Enabled = False
        Me.butonActivar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butonActivar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.butonActivar.Location = New System.Drawing.Point(472, 368)
        Me.butonActivar.Name = "butonActivar"
        Me.butonActivar.ResourceKeyForBgImage = Nothing
        Me.butonActivar.ResourceKeyForTooltip = Nothing
        Me.butonActivar.Size = New System.Drawing.Size(72, 24)
        Me.butonActivar.TabIndex = 13
        Me.butonActivar.Text = "Activar"
        '
        'butonDesactivar
        '
        Me.butonDesactivar.Enabled = False
        Me.butonDesactivar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butonDesactivar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.butonDesactivar.Location = New System.Drawing.Point(552, 368)
        Me.butonDesactivar.Name = "butonDesactivar"
        Me.butonDesactivar.ResourceKeyForBgImage = Nothing
        Me.butonDesactivar.ResourceKeyForTooltip = Nothing
        Me.butonDesactivar.Size = New System.Drawing.Size(72, 24)
        Me.butonDesactivar.TabIndex = 14
        Me.butonDesactivar.Text = "Desactivar"
        '
        'RichTextVisualizador
        '
        Me.RichTextVisualizador.Location = New System.Drawing.Point(96, 104)
        Me.RichTextVisualizador.Name = "RichTextVisualizador"
        Me.RichTextVisualizador.Size = New System.Drawing.Size(688, 256)
        Me.RichTextVisualizador.TabIndex = 17
        Me.RichTextVisualizador.Text = ""
        '
        'labelRetencion
        '
        Me.labelRetencion.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelRetencion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelRetencion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelRetencion.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelRetencion.Location = New System.Drawing.Point(416, 8)
        Me.labelRetencion.Multiline = True
        Me.labelRetencion.Name = "labelRetencion"
        Me.labelRetencion.ReadOnly = True
        Me.labelRetencion.ResourceKeyForTooltip = Nothing
        Me.labelRetencion.Size = New System.Drawing.Size(360, 24)
        Me.labelRetencion.TabIndex = 240
        Me.labelRetencion.TabStop = False
        Me.labelRetencion.Text = "Documento retenido"
        '
        'pictureRetencion
        '
        Me.pictureRetencion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureRetencion.Location = New System.Drawing.Point(384, 8)
        Me.pictureRetencion.Name = "pictureRetencion"
        Me.pictureRetencion.ResourceKeyForTooltip = Nothing
        Me.pictureRetencion.Size = New System.Drawing.Size(24, 24)
        Me.pictureRetencion.TabIndex = 239
        Me.pictureRetencion.TabStop = False
        '
        'FormIncidenciasDocumento
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(824, 550)
        Me.Controls.Add(Me.labelRetencion)
        Me.Controls.Add(Me.pictureRetencion)
        Me.Controls.Add(Me.butonDesactivar)
        Me.Controls.Add(Me.butonActivar)
        Me.Controls.Add(Me.listViewIncidencias)
        Me.Controls.Add(Me.buttonAniadir)
        Me.Controls.Add(Me.buttonActualizar)
        Me.Controls.Add(Me.buttonEliminar)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.labelIncidenciasSeleccionadas)
        Me.Controls.Add(Me.labelTextoIncidencia)
        Me.Controls.Add(Me.comboTreeIncidencia)
        Me.Controls.Add(Me.labelIncidencia)
        Me.Controls.Add(Me.RichTextVisualizador)
        Me.MinimumSize = New System.Drawing.Size(400, 408)
        Me.Name = "FormIncidenciasDocumento"
        Me.Text = "Incidencias de Documento"
        Me.Controls.SetChildIndex(Me.RichTextVisualizador, 0)
        Me.Controls.SetChildIndex(Me.labelIncidencia, 0)
        Me.Controls.SetChildIndex(Me.comboTreeIncidencia, 0)
        Me.Controls.SetChildIndex(Me.labelTextoIncidencia, 0)
        Me.Controls.SetChildIndex(Me.labelIncidenciasSeleccionadas, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.buttonEliminar, 0)
        Me.Controls.SetChildIndex(Me.buttonActualizar, 0)
        Me.Controls.SetChildIndex(Me.buttonAniadir, 0)
        Me.Controls.SetChildIndex(Me.listViewIncidencias, 0)
        Me.Controls.SetChildIndex(Me.butonActivar, 0)
        Me.Controls.SetChildIndex(Me.butonDesactivar, 0)
        Me.Controls.SetChildIndex(Me.pictureRetencion, 0)
        Me.Controls.SetChildIndex(Me.labelRetencion, 0)
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
