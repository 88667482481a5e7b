<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormDocumentacionFisica
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GridDocumentacion = New System.Windows.Forms.DataGridView()
        Me.grpDatosDocumentacion = New Gui.Forms.WinGroupBox()
        Me.btnEliminarArchivo = New Gui.Forms.WinButton()
        Me.btnArchivo = New Gui.Forms.WinButton()
        Me.listViewArchivos = New Gui.Forms.WinListView()
        Me.labelArchivos = New Gui.Forms.WinLabel()
        Me.txtObservaciones = New Gui.Forms.WinTextBox()
        Me.labelObservaciones = New Gui.Forms.WinLabel()
        Me.cmbDelegacion = New Gui.Forms.WinComboBox()
        Me.labelDelegacion = New Gui.Forms.WinLabel()
        Me.labelFecha = New Gui.Forms.WinLabel()
        Me.dtpFechaEntrada = New Gui.Forms.WinDateTimePicker()
        Me.chkListTiposDocumentacion = New System.Windows.Forms.CheckedListBox()
        Me.PanelBotonera = New Gui.Forms.WinRoundPanel()
        Me.btnCancelar = New Gui.Forms.WinButton()
        Me.btnAceptar = New Gui.Forms.WinButton()
        Me.btnNuevo = New Gui.Forms.WinButton()
        Me.btnEditar = New Gui.Forms.WinButton()
        Me.btnEliminar = New Gui.Forms.WinButton()
        Me.ImageListIconos = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.GridDocumentacion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDatosDocumentacion.SuspendLayout()
        Me.PanelBotonera.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridDocumentacion
        '
        Me.GridDocumentacion.BackgroundColor = System.Drawing.Color.White
        Me.GridDocumentacion.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridDocumentacion.Location = New System.Drawing.Point(13, 13)
        Me.GridDocumentacion.MultiSelect = False
        Me.GridDocumentacion.Name = "GridDocumentacion"
        Me.GridDocumentacion.ReadOnly = True
        Me.GridDocumentacion.Size = New System.Drawing.Size(803, 189)
        Me.GridDocumentacion.TabIndex = 1
        '
        'grpDatosDocumentacion
        '
        Me.grpDatosDocumentacion.AllowChangeColor = False
        Me.grpDatosDocumentacion.Controls.Add(Me.btnEliminarArchivo)
        Me.grpDatosDocumentacion.Controls.Add(Me.btnArchivo)
        Me.grpDatosDocumentacion.Controls.Add(Me.listViewArchivos)
        Me.grpDatosDocumentacion.Controls.Add(Me.labelArchivos)
        Me.grpDatosDocumentacion.Controls.Add(Me.txtObservaciones)
        Me.grpDatosDocumentacion.Controls.Add(Me.labelObservaciones)
        Me.grpDatosDocumentacion.Controls.Add(Me.cmbDelegacion)
        Me.grpDatosDocumentacion.Controls.Add(Me.labelDelegacion)
        Me.grpDatosDocumentacion.Controls.Add(Me.labelFecha)
        Me.grpDatosDocumentacion.Controls.Add(Me.dtpFechaEntrada)
        Me.grpDatosDocumentacion.Controls.Add(Me.chkListTiposDocumentacion)
        Me.grpDatosDocumentacion.enabled = True
        Me.grpDatosDocumentacion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpDatosDocumentacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.grpDatosDocumentacion.Location = New System.Drawing.Point(13, 246)
        Me.grpDatosDocumentacion.Name = "grpDatosDocumentacion"
        Me.grpDatosDocumentacion.Size = New System.Drawing.Size(803, 289)
        Me.grpDatosDocumentacion.TabIndex = 2
        Me.grpDatosDocumentacion.TabStop = False
        Me.grpDatosDocumentacion.text = "Datos"
        Me.grpDatosDocumentacion.text = "Datos"
        Me.grpDatosDocumentacion.UseLabelTitle = True
        '
        'btnEliminarArchivo
        '
        Me.btnEliminarArchivo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnEliminarArchivo.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnEliminarArchivo.Location = New System.Drawing.Point(526, 261)
        Me.btnEliminarArchivo.Name = "btnEliminarArchivo"
        Me.btnEliminarArchivo.ResourceKeyForBgImage = Nothing
        Me.btnEliminarArchivo.ResourceKeyForTooltip = Nothing
        Me.btnEliminarArchivo.Size = New System.Drawing.Size(131, 22)
        Me.btnEliminarArchivo.TabIndex = 19
        Me.btnEliminarArchivo.Text = "Eliminar archivo"
        '
        'btnArchivo
        '
        Me.btnArchivo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnArchivo.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnArchivo.Location = New System.Drawing.Point(376, 261)
        Me.btnArchivo.Name = "btnArchivo"
        Me.btnArchivo.ResourceKeyForBgImage = Nothing
        Me.btnArchivo.ResourceKeyForTooltip = Nothing
        Me.btnArchivo.Size = New System.Drawing.Size(131, 22)
        Me.btnArchivo.TabIndex = 18
        Me.btnArchivo.Text = "Añadir archivo"
        '
        'listViewArchivos
        '
        Me.listViewArchivos.AllowColumnReorder = True
        Me.listViewArchivos.BackColor = System.Drawing.Color.White
        Me.listViewArchivos.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listViewArchivos.FullRowSelect = True
        Me.listViewArchivos.Location = New System.Drawing.Point(376, 176)
        Me.listViewArchivos.Name = "listViewArchivos"
        Me.listViewArchivos.ResourceKeyForToolTip = Nothing
        Me.listViewArchivos.ShowHandCursor = False
        Me.listViewArchivos.Size = New System.Drawing.Size(411, 79)
        Me.listViewArchivos.TabIndex = 8
        Me.listViewArchivos.UseCompatibleStateImageBehavior = False
        Me.listViewArchivos.View = System.Windows.Forms.View.Details
        '
        'labelArchivos
        '
        Me.labelArchivos.AllowChangeColor = False
        Me.labelArchivos.BackColor = System.Drawing.SystemColors.Window
        Me.labelArchivos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelArchivos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelArchivos.Location = New System.Drawing.Point(256, 174)
        Me.labelArchivos.Multiline = True
        Me.labelArchivos.Name = "labelArchivos"
        Me.labelArchivos.ReadOnly = True
        Me.labelArchivos.ResourceKeyForTooltip = Nothing
        Me.labelArchivos.Size = New System.Drawing.Size(98, 20)
        Me.labelArchivos.TabIndex = 7
        Me.labelArchivos.TabStop = False
        Me.labelArchivos.Text = "Archivos"
        '
        'txtObservaciones
        '
        Me.txtObservaciones.AllowChangeColor = False
        Me.txtObservaciones.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtObservaciones.DecimalNumber = 0
        Me.txtObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtObservaciones.Location = New System.Drawing.Point(376, 58)
        Me.txtObservaciones.Multiline = True
        Me.txtObservaciones.Name = "txtObservaciones"
        Me.txtObservaciones.NumberOfDecimalDigits = 2
        Me.txtObservaciones.ResourceKeyForTooltip = Nothing
        Me.txtObservaciones.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtObservaciones.Size = New System.Drawing.Size(411, 111)
        Me.txtObservaciones.StoreDecimalNumber = False
        Me.txtObservaciones.TabIndex = 6
        '
        'labelObservaciones
        '
        Me.labelObservaciones.AllowChangeColor = False
        Me.labelObservaciones.BackColor = System.Drawing.SystemColors.Window
        Me.labelObservaciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelObservaciones.Location = New System.Drawing.Point(255, 58)
        Me.labelObservaciones.Multiline = True
        Me.labelObservaciones.Name = "labelObservaciones"
        Me.labelObservaciones.ReadOnly = True
        Me.labelObservaciones.ResourceKeyForTooltip = Nothing
        Me.labelObservaciones.Size = New System.Drawing.Size(120, 20)
        Me.labelObservaciones.TabIndex = 5
        Me.labelObservaciones.TabStop = False
        Me.labelObservaciones.Text = "Observaciones"
        '
        'cmbDelegacion
        '
        Me.cmbDelegacion.AllowChangeColor = False
        Me.cmbDelegacion.AutoComplete = False
        Me.cmbDelegacion.CurrentEditionMode = Gui.EditionModes.None
        Me.cmbDelegacion.DisplayMember = Nothing
        Me.cmbDelegacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDelegacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.cmbDelegacion.FormattingEnabled = True
        Me.cmbDelegacion.Location = New System.Drawing.Point(555, 23)
        Me.cmbDelegacion.Name = "cmbDelegacion"
        Me.cmbDelegacion.ResourceKeyForTooltip = Nothing
        Me.cmbDelegacion.Size = New System.Drawing.Size(232, 24)
        Me.cmbDelegacion.TabIndex = 4
        Me.cmbDelegacion.ValueMember = Nothing
        '
        'labelDelegacion
        '
        Me.labelDelegacion.AllowChangeColor = False
        Me.labelDelegacion.BackColor = System.Drawing.SystemColors.Window
        Me.labelDelegacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDelegacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDelegacion.Location = New System.Drawing.Point(483, 26)
        Me.labelDelegacion.Multiline = True
        Me.labelDelegacion.Name = "labelDelegacion"
        Me.labelDelegacion.ReadOnly = True
        Me.labelDelegacion.ResourceKeyForTooltip = Nothing
        Me.labelDelegacion.Size = New System.Drawing.Size(77, 20)
        Me.labelDelegacion.TabIndex = 3
        Me.labelDelegacion.TabStop = False
        Me.labelDelegacion.Text = "Delegación"
        '
        'labelFecha
        '
        Me.labelFecha.AllowChangeColor = False
        Me.labelFecha.BackColor = System.Drawing.SystemColors.Window
        Me.labelFecha.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFecha.Location = New System.Drawing.Point(256, 27)
        Me.labelFecha.Multiline = True
        Me.labelFecha.Name = "labelFecha"
        Me.labelFecha.ReadOnly = True
        Me.labelFecha.ResourceKeyForTooltip = Nothing
        Me.labelFecha.Size = New System.Drawing.Size(119, 20)
        Me.labelFecha.TabIndex = 2
        Me.labelFecha.TabStop = False
        Me.labelFecha.Text = "Fecha de entrada"
        '
        'dtpFechaEntrada
        '
        Me.dtpFechaEntrada.AllowChangeColor = False
        Me.dtpFechaEntrada.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.dtpFechaEntrada.CurrentEditionMode = Gui.EditionModes.None
        Me.dtpFechaEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtpFechaEntrada.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaEntrada.Location = New System.Drawing.Point(376, 23)
        Me.dtpFechaEntrada.Name = "dtpFechaEntrada"
        Me.dtpFechaEntrada.Size = New System.Drawing.Size(101, 24)
        Me.dtpFechaEntrada.TabIndex = 1
        '
        'chkListTiposDocumentacion
        '
        Me.chkListTiposDocumentacion.CheckOnClick = True
        Me.chkListTiposDocumentacion.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkListTiposDocumentacion.FormattingEnabled = True
        Me.chkListTiposDocumentacion.Location = New System.Drawing.Point(7, 24)
        Me.chkListTiposDocumentacion.Name = "chkListTiposDocumentacion"
        Me.chkListTiposDocumentacion.Size = New System.Drawing.Size(242, 260)
        Me.chkListTiposDocumentacion.TabIndex = 0
        Me.chkListTiposDocumentacion.ThreeDCheckBoxes = True
        '
        'PanelBotonera
        '
        Me.PanelBotonera.AllowChangeColor = False
        Me.PanelBotonera.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelBotonera.BackColor = System.Drawing.Color.Transparent
        Me.PanelBotonera.Controls.Add(Me.btnCancelar)
        Me.PanelBotonera.Controls.Add(Me.btnAceptar)
        Me.PanelBotonera.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelBotonera.Location = New System.Drawing.Point(627, 541)
        Me.PanelBotonera.Name = "PanelBotonera"
        Me.PanelBotonera.Size = New System.Drawing.Size(174, 40)
        Me.PanelBotonera.TabIndex = 11
        '
        'btnCancelar
        '
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnCancelar.Location = New System.Drawing.Point(90, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.ResourceKeyForBgImage = Nothing
        Me.btnCancelar.ResourceKeyForTooltip = Nothing
        Me.btnCancelar.Size = New System.Drawing.Size(75, 24)
        Me.btnCancelar.TabIndex = 12
        Me.btnCancelar.Text = "Cancelar"
        '
        'btnAceptar
        '
        Me.btnAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.ResourceKeyForBgImage = Nothing
        Me.btnAceptar.ResourceKeyForTooltip = Nothing
        Me.btnAceptar.Size = New System.Drawing.Size(75, 24)
        Me.btnAceptar.TabIndex = 11
        Me.btnAceptar.Text = "Aceptar"
        '
        'btnNuevo
        '
        Me.btnNuevo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnNuevo.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnNuevo.Location = New System.Drawing.Point(13, 214)
        Me.btnNuevo.Name = "btnNuevo"
        Me.btnNuevo.ResourceKeyForBgImage = Nothing
        Me.btnNuevo.ResourceKeyForTooltip = Nothing
        Me.btnNuevo.Size = New System.Drawing.Size(131, 22)
        Me.btnNuevo.TabIndex = 17
        Me.btnNuevo.Text = "Nueva documentación"
        '
        'btnEditar
        '
        Me.btnEditar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnEditar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnEditar.Location = New System.Drawing.Point(163, 214)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.ResourceKeyForBgImage = Nothing
        Me.btnEditar.ResourceKeyForTooltip = Nothing
        Me.btnEditar.Size = New System.Drawing.Size(75, 22)
        Me.btnEditar.TabIndex = 18
        Me.btnEditar.Text = "Editar"
        '
        'btnEliminar
        '
        Me.btnEliminar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnEliminar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnEliminar.Location = New System.Drawing.Point(259, 214)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.ResourceKeyForBgImage = Nothing
        Me.btnEliminar.ResourceKeyForTooltip = Nothing
        Me.btnEliminar.Size = New System.Drawing.Size(75, 22)
        Me.btnEliminar.TabIndex = 19
        Me.btnEliminar.Text = "Eliminar"
        '
        'ImageListIconos
        '
        Me.ImageListIconos.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageListIconos.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListIconos.TransparentColor = System.Drawing.Color.Transparent
        '
        'FormDocumentacionFisica
        '
        Me.ClientSize = New System.Drawing.Size(846, 593)
        Me.Controls.Add(Me.btnNuevo)
        Me.Controls.Add(Me.btnEditar)
        Me.Controls.Add(Me.btnEliminar)
        Me.Controls.Add(Me.PanelBotonera)
        Me.Controls.Add(Me.grpDatosDocumentacion)
        Me.Controls.Add(Me.GridDocumentacion)
        Me.Name = "FormDocumentacionFisica"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Documentación física tramitada"
        Me.Controls.SetChildIndex(Me.GridDocumentacion, 0)
        Me.Controls.SetChildIndex(Me.grpDatosDocumentacion, 0)
        Me.Controls.SetChildIndex(Me.PanelBotonera, 0)
        Me.Controls.SetChildIndex(Me.btnEliminar, 0)
        Me.Controls.SetChildIndex(Me.btnEditar, 0)
        Me.Controls.SetChildIndex(Me.btnNuevo, 0)
        CType(Me.GridDocumentacion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDatosDocumentacion.ResumeLayout(False)
        Me.grpDatosDocumentacion.PerformLayout()
        Me.PanelBotonera.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GridDocumentacion As System.Windows.Forms.DataGridView
    Friend WithEvents grpDatosDocumentacion As Gui.Forms.WinGroupBox
    Friend WithEvents labelFecha As Gui.Forms.WinLabel
    Friend WithEvents dtpFechaEntrada As Gui.Forms.WinDateTimePicker
    Friend WithEvents chkListTiposDocumentacion As System.Windows.Forms.CheckedListBox
    Friend WithEvents PanelBotonera As Gui.Forms.WinRoundPanel
    Friend WithEvents btnCancelar As Gui.Forms.WinButton
    Friend WithEvents btnAceptar As Gui.Forms.WinButton
    Friend WithEvents labelDelegacion As Gui.Forms.WinLabel
    Friend WithEvents txtObservaciones As Gui.Forms.WinTextBox
    Friend WithEvents labelObservaciones As Gui.Forms.WinLabel
    Friend WithEvents cmbDelegacion As Gui.Forms.WinComboBox
    Friend WithEvents btnNuevo As Gui.Forms.WinButton
    Friend WithEvents btnEditar As Gui.Forms.WinButton
    Friend WithEvents btnEliminar As Gui.Forms.WinButton
    Friend WithEvents btnArchivo As Gui.Forms.WinButton
    Friend WithEvents listViewArchivos As Gui.Forms.WinListView
    Friend WithEvents labelArchivos As Gui.Forms.WinLabel
    Friend WithEvents ImageListIconos As System.Windows.Forms.ImageList
    Friend WithEvents btnEliminarArchivo As Gui.Forms.WinButton
End Class
