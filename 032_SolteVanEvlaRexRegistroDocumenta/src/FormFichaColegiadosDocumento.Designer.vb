Imports Gui.Forms
Imports SolteVan.EvlaRex.Entidades

Partial Class FormFichaColegiadosDocumento
    Inherits Gui.Forms.WinForm
#Region " Código generado por el Diseñador de Windows Forms "

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents UcDatosPersona1 As UCDatosPersona
    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents UcDatosOrganismo1 As UCDatosOrganismo
    Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Friend WithEvents PanelBusquedaSencillaColegiados As PanelBusquedaSencilla
    Friend WithEvents WinGroupCaracteristicasColegiado As Gui.Forms.WinGroupBox
    Friend WithEvents WinCheckBoxPorcentajeEquitativo As Gui.Forms.WinCheckBox
    Friend WithEvents labelGestionCobro As Gui.Forms.WinLabel
    Friend WithEvents labelPorcentaje As Gui.Forms.WinLabel
    Friend WithEvents labelFuncion As Gui.Forms.WinLabel
    Friend WithEvents wincomboGestionCobro As Gui.Forms.WinComboBox
    Friend WithEvents wintextBoxPorcentaje As Gui.Forms.WinTextBox
    Friend WithEvents wincomboFuncion As Gui.Forms.WinComboBox
    Friend WithEvents WinCheckBoxColegiadosFirmantes As Gui.Forms.WinCheckBox
    Friend WithEvents WinCheckBoxCompatibilidad As Gui.Forms.WinCheckBox
    Friend WithEvents buttonFuncionesold As Gui.Forms.WinButton
    Friend WithEvents labelfunciones As Gui.Forms.WinLabel
    Friend WithEvents buttonFunciones As System.Windows.Forms.Button
    Friend WithEvents WinCheckBoxDocVoluntario As WinCheckBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.WinGroupCaracteristicasColegiado = New Gui.Forms.WinGroupBox()
        Me.labelfunciones = New Gui.Forms.WinLabel()
        Me.buttonFunciones = New System.Windows.Forms.Button()
        Me.buttonFuncionesold = New Gui.Forms.WinButton()
        Me.wincomboGestionCobro = New Gui.Forms.WinComboBox()
        Me.labelGestionCobro = New Gui.Forms.WinLabel()
        Me.wintextBoxPorcentaje = New Gui.Forms.WinTextBox()
        Me.labelPorcentaje = New Gui.Forms.WinLabel()
        Me.labelFuncion = New Gui.Forms.WinLabel()
        Me.wincomboFuncion = New Gui.Forms.WinComboBox()
        Me.WinCheckBoxPorcentajeEquitativo = New Gui.Forms.WinCheckBox()
        Me.WinCheckBoxColegiadosFirmantes = New Gui.Forms.WinCheckBox()
        Me.WinCheckBoxCompatibilidad = New Gui.Forms.WinCheckBox()
        Me.WinCheckBoxDocVoluntario = New Gui.Forms.WinCheckBox()
        Me.WinRoundPanel1 = New PanelRedondo()
        Me.WinButtonCancelar = New Gui.Forms.WinButton()
        Me.WinButtonAceptar = New Gui.Forms.WinButton()
        Me.PanelBusquedaSencillaColegiados = New PanelBusquedaSencilla()
        Me.UcDatosPersona1 = New SolteVan.EvlaRex.Entidades.UCDatosPersona()
        Me.UcDatosOrganismo1 = New SolteVan.EvlaRex.Entidades.UCDatosOrganismo()
        Me.WinGroupCaracteristicasColegiado.SuspendLayout()
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'WinGroupCaracteristicasColegiado
        '
        Me.WinGroupCaracteristicasColegiado.AllowChangeColor = False
        Me.WinGroupCaracteristicasColegiado.Controls.Add(Me.labelfunciones)
        Me.WinGroupCaracteristicasColegiado.Controls.Add(Me.buttonFunciones)
        Me.WinGroupCaracteristicasColegiado.Controls.Add(Me.buttonFuncionesold)
        Me.WinGroupCaracteristicasColegiado.Controls.Add(Me.wincomboGestionCobro)
        Me.WinGroupCaracteristicasColegiado.Controls.Add(Me.labelGestionCobro)
        Me.WinGroupCaracteristicasColegiado.Controls.Add(Me.wintextBoxPorcentaje)
        Me.WinGroupCaracteristicasColegiado.Controls.Add(Me.labelPorcentaje)
        Me.WinGroupCaracteristicasColegiado.Controls.Add(Me.labelFuncion)
        Me.WinGroupCaracteristicasColegiado.Controls.Add(Me.wincomboFuncion)
        Me.WinGroupCaracteristicasColegiado.enabled = True
        Me.WinGroupCaracteristicasColegiado.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinGroupCaracteristicasColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinGroupCaracteristicasColegiado.Location = New System.Drawing.Point(8, 240)
        Me.WinGroupCaracteristicasColegiado.Name = "WinGroupCaracteristicasColegiado"
        Me.WinGroupCaracteristicasColegiado.Size = New System.Drawing.Size(776, 92)
        Me.WinGroupCaracteristicasColegiado.TabIndex = 4
        Me.WinGroupCaracteristicasColegiado.TabStop = False
        Me.WinGroupCaracteristicasColegiado.text = ""
        Me.WinGroupCaracteristicasColegiado.UseLabelTitle = True
        '
        'labelfunciones
        '
        Me.labelfunciones.AllowChangeColor = False
        Me.labelfunciones.BackColor = System.Drawing.SystemColors.Window
        Me.labelfunciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelfunciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelfunciones.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelfunciones.Location = New System.Drawing.Point(201, 27)
        Me.labelfunciones.Multiline = True
        Me.labelfunciones.Name = "labelfunciones"
        Me.labelfunciones.ReadOnly = True
        Me.labelfunciones.ResourceKeyForTooltip = Nothing
        Me.labelfunciones.Size = New System.Drawing.Size(436, 23)
        Me.labelfunciones.TabIndex = 16
        Me.labelfunciones.TabStop = False
        Me.labelfunciones.Text = "Proyectista"
        '
        'buttonFunciones
        '
        Me.buttonFunciones.Location = New System.Drawing.Point(167, 27)
        Me.buttonFunciones.Name = "buttonFunciones"
        Me.buttonFunciones.Size = New System.Drawing.Size(33, 23)
        Me.buttonFunciones.TabIndex = 31
        Me.buttonFunciones.Text = "..."
        Me.buttonFunciones.UseVisualStyleBackColor = True
        '
        'buttonFuncionesold
        '
        Me.buttonFuncionesold.BackColor = System.Drawing.SystemColors.Window
        Me.buttonFuncionesold.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonFuncionesold.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonFuncionesold.Location = New System.Drawing.Point(168, 26)
        Me.buttonFuncionesold.Name = "buttonFuncionesold"
        Me.buttonFuncionesold.ResourceKeyForBgImage = Nothing
        Me.buttonFuncionesold.ResourceKeyForTooltip = Nothing
        Me.buttonFuncionesold.Size = New System.Drawing.Size(27, 24)
        Me.buttonFuncionesold.TabIndex = 30
        Me.buttonFuncionesold.Text = "..."
        Me.buttonFuncionesold.UseVisualStyleBackColor = False
        Me.buttonFuncionesold.Visible = False
        '
        'wincomboGestionCobro
        '
        Me.wincomboGestionCobro.AllowChangeColor = False
        Me.wincomboGestionCobro.AutoComplete = False
        Me.wincomboGestionCobro.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.wincomboGestionCobro.DisplayMember = Nothing
        Me.wincomboGestionCobro.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.wincomboGestionCobro.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.wincomboGestionCobro.Location = New System.Drawing.Point(168, 86)
        Me.wincomboGestionCobro.Name = "wincomboGestionCobro"
        Me.wincomboGestionCobro.ResourceKeyForTooltip = Nothing
        Me.wincomboGestionCobro.Size = New System.Drawing.Size(445, 24)
        Me.wincomboGestionCobro.TabIndex = 15
        Me.wincomboGestionCobro.TextoPrimerElemento = ""
        Me.wincomboGestionCobro.ValueMember = Nothing
        Me.wincomboGestionCobro.Visible = False
        '
        'labelGestionCobro
        '
        Me.labelGestionCobro.AllowChangeColor = False
        Me.labelGestionCobro.BackColor = System.Drawing.SystemColors.Window
        Me.labelGestionCobro.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelGestionCobro.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelGestionCobro.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelGestionCobro.Location = New System.Drawing.Point(16, 91)
        Me.labelGestionCobro.Multiline = True
        Me.labelGestionCobro.Name = "labelGestionCobro"
        Me.labelGestionCobro.ReadOnly = True
        Me.labelGestionCobro.ResourceKeyForTooltip = Nothing
        Me.labelGestionCobro.Size = New System.Drawing.Size(145, 20)
        Me.labelGestionCobro.TabIndex = 14
        Me.labelGestionCobro.TabStop = False
        Me.labelGestionCobro.Text = "Gestión de Cobro:"
        Me.labelGestionCobro.Visible = False
        '
        'wintextBoxPorcentaje
        '
        Me.wintextBoxPorcentaje.AllowChangeColor = False
        Me.wintextBoxPorcentaje.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.wintextBoxPorcentaje.DecimalNumber = 0.0R
        Me.wintextBoxPorcentaje.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.wintextBoxPorcentaje.Location = New System.Drawing.Point(168, 56)
        Me.wintextBoxPorcentaje.Name = "wintextBoxPorcentaje"
        Me.wintextBoxPorcentaje.NumberOfDecimalDigits = 2
        Me.wintextBoxPorcentaje.ResourceKeyForTooltip = Nothing
        Me.wintextBoxPorcentaje.Size = New System.Drawing.Size(72, 24)
        Me.wintextBoxPorcentaje.StoreDecimalNumber = False
        Me.wintextBoxPorcentaje.TabIndex = 13
        '
        'labelPorcentaje
        '
        Me.labelPorcentaje.AllowChangeColor = False
        Me.labelPorcentaje.BackColor = System.Drawing.SystemColors.Window
        Me.labelPorcentaje.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPorcentaje.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPorcentaje.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelPorcentaje.Location = New System.Drawing.Point(16, 58)
        Me.labelPorcentaje.Multiline = True
        Me.labelPorcentaje.Name = "labelPorcentaje"
        Me.labelPorcentaje.ReadOnly = True
        Me.labelPorcentaje.ResourceKeyForTooltip = Nothing
        Me.labelPorcentaje.Size = New System.Drawing.Size(147, 23)
        Me.labelPorcentaje.TabIndex = 11
        Me.labelPorcentaje.TabStop = False
        Me.labelPorcentaje.Text = "Porcentaje"
        '
        'labelFuncion
        '
        Me.labelFuncion.AllowChangeColor = False
        Me.labelFuncion.BackColor = System.Drawing.SystemColors.Window
        Me.labelFuncion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFuncion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFuncion.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelFuncion.Location = New System.Drawing.Point(16, 26)
        Me.labelFuncion.Multiline = True
        Me.labelFuncion.Name = "labelFuncion"
        Me.labelFuncion.ReadOnly = True
        Me.labelFuncion.ResourceKeyForTooltip = Nothing
        Me.labelFuncion.Size = New System.Drawing.Size(147, 23)
        Me.labelFuncion.TabIndex = 10
        Me.labelFuncion.TabStop = False
        Me.labelFuncion.Text = "Función:"
        '
        'wincomboFuncion
        '
        Me.wincomboFuncion.AllowChangeColor = False
        Me.wincomboFuncion.AutoComplete = False
        Me.wincomboFuncion.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.wincomboFuncion.DisplayMember = Nothing
        Me.wincomboFuncion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.wincomboFuncion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.wincomboFuncion.Location = New System.Drawing.Point(475, 23)
        Me.wincomboFuncion.Name = "wincomboFuncion"
        Me.wincomboFuncion.ResourceKeyForTooltip = Nothing
        Me.wincomboFuncion.Size = New System.Drawing.Size(55, 24)
        Me.wincomboFuncion.TabIndex = 12
        Me.wincomboFuncion.TextoPrimerElemento = ""
        Me.wincomboFuncion.ValueMember = Nothing
        Me.wincomboFuncion.Visible = False
        '
        'WinCheckBoxPorcentajeEquitativo
        '
        Me.WinCheckBoxPorcentajeEquitativo.Checked = True
        Me.WinCheckBoxPorcentajeEquitativo.CheckState = System.Windows.Forms.CheckState.Checked
        Me.WinCheckBoxPorcentajeEquitativo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinCheckBoxPorcentajeEquitativo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinCheckBoxPorcentajeEquitativo.Location = New System.Drawing.Point(266, 300)
        Me.WinCheckBoxPorcentajeEquitativo.Name = "WinCheckBoxPorcentajeEquitativo"
        Me.WinCheckBoxPorcentajeEquitativo.ResourceKeyForTooltip = Nothing
        Me.WinCheckBoxPorcentajeEquitativo.Size = New System.Drawing.Size(500, 24)
        Me.WinCheckBoxPorcentajeEquitativo.TabIndex = 16
        Me.WinCheckBoxPorcentajeEquitativo.Text = "% equitativo"
        '
        'WinCheckBoxColegiadosFirmantes
        '
        Me.WinCheckBoxColegiadosFirmantes.Checked = True
        Me.WinCheckBoxColegiadosFirmantes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.WinCheckBoxColegiadosFirmantes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinCheckBoxColegiadosFirmantes.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinCheckBoxColegiadosFirmantes.Location = New System.Drawing.Point(24, 462)
        Me.WinCheckBoxColegiadosFirmantes.Name = "WinCheckBoxColegiadosFirmantes"
        Me.WinCheckBoxColegiadosFirmantes.ResourceKeyForTooltip = Nothing
        Me.WinCheckBoxColegiadosFirmantes.Size = New System.Drawing.Size(538, 24)
        Me.WinCheckBoxColegiadosFirmantes.TabIndex = 27
        Me.WinCheckBoxColegiadosFirmantes.Text = "Todos los colegiados de la sociedad  firman el documento"
        '
        'WinCheckBoxCompatibilidad
        '
        Me.WinCheckBoxCompatibilidad.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.WinCheckBoxCompatibilidad.Checked = True
        Me.WinCheckBoxCompatibilidad.CheckState = System.Windows.Forms.CheckState.Checked
        Me.WinCheckBoxCompatibilidad.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinCheckBoxCompatibilidad.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinCheckBoxCompatibilidad.Location = New System.Drawing.Point(24, 337)
        Me.WinCheckBoxCompatibilidad.Name = "WinCheckBoxCompatibilidad"
        Me.WinCheckBoxCompatibilidad.ResourceKeyForTooltip = Nothing
        Me.WinCheckBoxCompatibilidad.Size = New System.Drawing.Size(573, 57)
        Me.WinCheckBoxCompatibilidad.TabIndex = 28
        Me.WinCheckBoxCompatibilidad.Text = "Declaro formalmente y bajo..."
        Me.WinCheckBoxCompatibilidad.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'WinCheckBoxDocVoluntario
        '
        Me.WinCheckBoxDocVoluntario.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.WinCheckBoxDocVoluntario.Checked = True
        Me.WinCheckBoxDocVoluntario.CheckState = System.Windows.Forms.CheckState.Checked
        Me.WinCheckBoxDocVoluntario.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinCheckBoxDocVoluntario.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinCheckBoxDocVoluntario.Location = New System.Drawing.Point(24, 398)
        Me.WinCheckBoxDocVoluntario.Name = "WinCheckBoxDocVoluntario"
        Me.WinCheckBoxDocVoluntario.ResourceKeyForTooltip = Nothing
        Me.WinCheckBoxDocVoluntario.Size = New System.Drawing.Size(573, 62)
        Me.WinCheckBoxDocVoluntario.TabIndex = 29
        Me.WinCheckBoxDocVoluntario.Text = "Presento Voluntariamente el documento a visar..."
        Me.WinCheckBoxDocVoluntario.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonAceptar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(611, 338)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(155, 39)
        Me.WinRoundPanel1.TabIndex = 26
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(83, 8)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(62, 24)
        Me.WinButtonCancelar.TabIndex = 28
        Me.WinButtonCancelar.Text = "CANCELAR"
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(8, 8)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(70, 24)
        Me.WinButtonAceptar.TabIndex = 27
        Me.WinButtonAceptar.Text = "ACEPTAR"
        '
        'PanelBusquedaSencillaColegiados
        '
        Me.PanelBusquedaSencillaColegiados.AllowChangeColor = False
        Me.PanelBusquedaSencillaColegiados.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.PanelBusquedaSencillaColegiados.FiltroAdicional = Nothing
        Me.PanelBusquedaSencillaColegiados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelBusquedaSencillaColegiados.HabilitaRetornoParaBuscar = False
        Me.PanelBusquedaSencillaColegiados.Location = New System.Drawing.Point(0, 2)
        Me.PanelBusquedaSencillaColegiados.Name = "PanelBusquedaSencillaColegiados"
        Me.PanelBusquedaSencillaColegiados.Paginar = True
        Me.PanelBusquedaSencillaColegiados.ResultadosPorPagina = 25
        Me.PanelBusquedaSencillaColegiados.Size = New System.Drawing.Size(793, 64)
        Me.PanelBusquedaSencillaColegiados.TabIndex = 0
        '
        'UcDatosPersona1
        '
        Me.UcDatosPersona1.AllowChangeColor = False
        Me.UcDatosPersona1.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.UcDatosPersona1.Location = New System.Drawing.Point(8, 72)
        Me.UcDatosPersona1.Name = "UcDatosPersona1"
        Me.UcDatosPersona1.Size = New System.Drawing.Size(776, 163)
        Me.UcDatosPersona1.TabIndex = 1
        '
        'UcDatosOrganismo1
        '
        Me.UcDatosOrganismo1.AllowChangeColor = False
        Me.UcDatosOrganismo1.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.UcDatosOrganismo1.Location = New System.Drawing.Point(8, 72)
        Me.UcDatosOrganismo1.Name = "UcDatosOrganismo1"
        Me.UcDatosOrganismo1.Size = New System.Drawing.Size(776, 163)
        Me.UcDatosOrganismo1.TabIndex = 3
        '
        'FormFichaColegiadosDocumento
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(795, 491)
        Me.Controls.Add(Me.UcDatosPersona1)
        Me.Controls.Add(Me.WinCheckBoxDocVoluntario)
        Me.Controls.Add(Me.WinCheckBoxPorcentajeEquitativo)
        Me.Controls.Add(Me.WinGroupCaracteristicasColegiado)
        Me.Controls.Add(Me.WinCheckBoxCompatibilidad)
        Me.Controls.Add(Me.WinCheckBoxColegiadosFirmantes)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.PanelBusquedaSencillaColegiados)
        Me.Controls.Add(Me.UcDatosOrganismo1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormFichaColegiadosDocumento"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FormFichaColegiado"
        Me.Controls.SetChildIndex(Me.UcDatosOrganismo1, 0)
        Me.Controls.SetChildIndex(Me.PanelBusquedaSencillaColegiados, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.WinCheckBoxColegiadosFirmantes, 0)
        Me.Controls.SetChildIndex(Me.WinCheckBoxCompatibilidad, 0)
        Me.Controls.SetChildIndex(Me.WinGroupCaracteristicasColegiado, 0)
        Me.Controls.SetChildIndex(Me.WinCheckBoxPorcentajeEquitativo, 0)
        Me.Controls.SetChildIndex(Me.WinCheckBoxDocVoluntario, 0)
        Me.Controls.SetChildIndex(Me.UcDatosPersona1, 0)
        Me.WinGroupCaracteristicasColegiado.ResumeLayout(False)
        Me.WinGroupCaracteristicasColegiado.PerformLayout()
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
