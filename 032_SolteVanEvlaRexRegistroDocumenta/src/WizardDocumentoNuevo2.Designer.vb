Partial Class WizardDocumentoNuevo2
    Inherits Gui.Forms.WinUserControl
    Implements Generic.UtilityForms.IWizardable, Generic.Resources.IResourceKeys

#Region " Código generado por el Diseñador de Windows Forms "

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.grpDocumentacion = New Gui.Forms.WinCheckGroup(Me.components)
        Me.picDirEjecucion = New Gui.Forms.WinPictureBox
        Me.picDirObra = New Gui.Forms.WinPictureBox
        Me.picProyecto = New Gui.Forms.WinPictureBox
        Me.rbtCordinacionSS = New Gui.Forms.WinRadioButton
        Me.picCoordSS = New Gui.Forms.WinPictureBox
        Me.rbtDireccionEjecucion = New Gui.Forms.WinRadioButton
        Me.rbtProyecto = New Gui.Forms.WinRadioButton
        Me.rbtDireccionObra = New Gui.Forms.WinRadioButton
        Me.chkListDocumentoNuevo = New System.Windows.Forms.CheckedListBox
        Me.chkListDocumentosTecnicos = New System.Windows.Forms.CheckedListBox
        Me.labelTitulo = New Gui.Forms.WinLabel
        Me.ToolTipPaso2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpModificaciones = New Gui.Forms.WinCheckGroup(Me.components)
        Me.labelDocAModificar = New Gui.Forms.WinLabel
        Me.cmbDocumentos = New Gui.Forms.WinComboBox
        Me.labelModDocVisada = New Gui.Forms.WinLabel
        Me.chkCambiosNonEdif = New Gui.Forms.WinCheckBox
        Me.chkCambiosEdif = New Gui.Forms.WinCheckGroup(Me.components)
        Me.rbtModificacionesNoSustanciales = New Gui.Forms.WinRadioButton
        Me.rbtModificacionesSustanciales = New Gui.Forms.WinRadioButton
        Me.chkAdicional = New Gui.Forms.WinCheckBox
        Me.LabelSelDocumentacion = New Gui.Forms.WinLabel
        Me.grpNuevaDocumentacion = New Gui.Forms.WinCheckGroup(Me.components)
        Me.grpDocumentosTecnicos = New Gui.Forms.WinCheckGroup(Me.components)
        Me.labelAviso = New Gui.Forms.WinLabel
        Me.grpDocumentacion.SuspendLayout()
        CType(Me.picDirEjecucion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picDirObra, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picProyecto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picCoordSS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpModificaciones.SuspendLayout()
        Me.chkCambiosEdif.SuspendLayout()
        Me.grpNuevaDocumentacion.SuspendLayout()
        Me.grpDocumentosTecnicos.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpDocumentacion
        '
        Me.grpDocumentacion.AllowChangeColor = False
        Me.grpDocumentacion.Checked = False
        Me.grpDocumentacion.CheckVisible = True
        Me.grpDocumentacion.Controls.Add(Me.picDirEjecucion)
        Me.grpDocumentacion.Controls.Add(Me.picDirObra)
        Me.grpDocumentacion.Controls.Add(Me.picProyecto)
        Me.grpDocumentacion.Controls.Add(Me.rbtCordinacionSS)
        Me.grpDocumentacion.Controls.Add(Me.picCoordSS)
        Me.grpDocumentacion.Controls.Add(Me.rbtDireccionEjecucion)
        Me.grpDocumentacion.Controls.Add(Me.rbtProyecto)
        Me.grpDocumentacion.Controls.Add(Me.rbtDireccionObra)
        Me.grpDocumentacion.enabled = True
        Me.grpDocumentacion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpDocumentacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.grpDocumentacion.Location = New System.Drawing.Point(5, 26)
        Me.grpDocumentacion.Name = "grpDocumentacion"
        Me.grpDocumentacion.PictureLocation = New System.Drawing.Point(176, 0)
        Me.grpDocumentacion.PictureSize = New System.Drawing.Size(12, 12)
        Me.grpDocumentacion.PictureTag = Nothing
        Me.grpDocumentacion.PictureVisible = True
        Me.grpDocumentacion.Size = New System.Drawing.Size(631, 44)
        Me.grpDocumentacion.TabIndex = 0
        Me.grpDocumentacion.TabStop = False
        Me.grpDocumentacion.text = ""
        Me.grpDocumentacion.UseLabelTitle = True
        '
        'picDirEjecucion
        '
        Me.picDirEjecucion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picDirEjecucion.Location = New System.Drawing.Point(255, 13)
        Me.picDirEjecucion.Name = "picDirEjecucion"
        Me.picDirEjecucion.ResourceKeyForTooltip = Nothing
        Me.picDirEjecucion.Size = New System.Drawing.Size(36, 24)
        Me.picDirEjecucion.TabIndex = 20
        Me.picDirEjecucion.TabStop = False
        '
        'picDirObra
        '
        Me.picDirObra.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picDirObra.Location = New System.Drawing.Point(118, 13)
        Me.picDirObra.Name = "picDirObra"
        Me.picDirObra.ResourceKeyForTooltip = Nothing
        Me.picDirObra.Size = New System.Drawing.Size(36, 24)
        Me.picDirObra.TabIndex = 19
        Me.picDirObra.TabStop = False
        '
        'picProyecto
        '
        Me.picProyecto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picProyecto.Location = New System.Drawing.Point(8, 12)
        Me.picProyecto.Name = "picProyecto"
        Me.picProyecto.ResourceKeyForTooltip = Nothing
        Me.picProyecto.Size = New System.Drawing.Size(36, 24)
        Me.picProyecto.TabIndex = 18
        Me.picProyecto.TabStop = False
        '
        'rbtCordinacionSS
        '
        Me.rbtCordinacionSS.AutoSize = True
        Me.rbtCordinacionSS.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtCordinacionSS.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtCordinacionSS.Location = New System.Drawing.Point(456, 14)
        Me.rbtCordinacionSS.Name = "rbtCordinacionSS"
        Me.rbtCordinacionSS.ResourceKeyForTooltip = Nothing
        Me.rbtCordinacionSS.Size = New System.Drawing.Size(173, 22)
        Me.rbtCordinacionSS.TabIndex = 2
        Me.rbtCordinacionSS.TabStop = True
        Me.rbtCordinacionSS.Text = "Coord. de Seg. y Salud"
        Me.rbtCordinacionSS.UseVisualStyleBackColor = True
        '
        'picCoordSS
        '
        Me.picCoordSS.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picCoordSS.Location = New System.Drawing.Point(418, 13)
        Me.picCoordSS.Name = "picCoordSS"
        Me.picCoordSS.ResourceKeyForTooltip = Nothing
        Me.picCoordSS.Size = New System.Drawing.Size(36, 24)
        Me.picCoordSS.TabIndex = 21
        Me.picCoordSS.TabStop = False
        '
        'rbtDireccionEjecucion
        '
        Me.rbtDireccionEjecucion.AutoSize = True
        Me.rbtDireccionEjecucion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtDireccionEjecucion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtDireccionEjecucion.Location = New System.Drawing.Point(293, 16)
        Me.rbtDireccionEjecucion.Name = "rbtDireccionEjecucion"
        Me.rbtDireccionEjecucion.ResourceKeyForTooltip = Nothing
        Me.rbtDireccionEjecucion.Size = New System.Drawing.Size(135, 22)
        Me.rbtDireccionEjecucion.TabIndex = 3
        Me.rbtDireccionEjecucion.TabStop = True
        Me.rbtDireccionEjecucion.Text = "Dir. de Ejecución"
        Me.rbtDireccionEjecucion.UseVisualStyleBackColor = True
        '
        'rbtProyecto
        '
        Me.rbtProyecto.AutoSize = True
        Me.rbtProyecto.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtProyecto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtProyecto.Location = New System.Drawing.Point(44, 14)
        Me.rbtProyecto.Name = "rbtProyecto"
        Me.rbtProyecto.ResourceKeyForTooltip = Nothing
        Me.rbtProyecto.Size = New System.Drawing.Size(88, 22)
        Me.rbtProyecto.TabIndex = 0
        Me.rbtProyecto.TabStop = True
        Me.rbtProyecto.Text = "Proyecto"
        Me.rbtProyecto.UseVisualStyleBackColor = True
        '
        'rbtDireccionObra
        '
        Me.rbtDireccionObra.AutoSize = True
        Me.rbtDireccionObra.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtDireccionObra.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtDireccionObra.Location = New System.Drawing.Point(156, 16)
        Me.rbtDireccionObra.Name = "rbtDireccionObra"
        Me.rbtDireccionObra.ResourceKeyForTooltip = Nothing
        Me.rbtDireccionObra.Size = New System.Drawing.Size(106, 22)
        Me.rbtDireccionObra.TabIndex = 1
        Me.rbtDireccionObra.TabStop = True
        Me.rbtDireccionObra.Text = "Dir. de Obra"
        Me.rbtDireccionObra.UseVisualStyleBackColor = True
        '
        'chkListDocumentoNuevo
        '
        Me.chkListDocumentoNuevo.CheckOnClick = True
        Me.chkListDocumentoNuevo.ColumnWidth = 330
        Me.chkListDocumentoNuevo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.chkListDocumentoNuevo.FormattingEnabled = True
        Me.chkListDocumentoNuevo.Location = New System.Drawing.Point(16, 22)
        Me.chkListDocumentoNuevo.MultiColumn = True
        Me.chkListDocumentoNuevo.Name = "chkListDocumentoNuevo"
        Me.chkListDocumentoNuevo.Size = New System.Drawing.Size(609, 79)
        Me.chkListDocumentoNuevo.TabIndex = 4
        '
        'chkListDocumentosTecnicos
        '
        Me.chkListDocumentosTecnicos.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.chkListDocumentosTecnicos.CheckOnClick = True
        Me.chkListDocumentosTecnicos.ColumnWidth = 330
        Me.chkListDocumentosTecnicos.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.chkListDocumentosTecnicos.FormattingEnabled = True
        Me.chkListDocumentosTecnicos.Location = New System.Drawing.Point(15, 22)
        Me.chkListDocumentosTecnicos.MultiColumn = True
        Me.chkListDocumentosTecnicos.Name = "chkListDocumentosTecnicos"
        Me.chkListDocumentosTecnicos.Size = New System.Drawing.Size(610, 79)
        Me.chkListDocumentosTecnicos.TabIndex = 6
        '
        'labelTitulo
        '
        Me.labelTitulo.AllowChangeColor = False
        Me.labelTitulo.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelTitulo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTitulo.Location = New System.Drawing.Point(5, 12)
        Me.labelTitulo.Multiline = True
        Me.labelTitulo.Name = "labelTitulo"
        Me.labelTitulo.ReadOnly = True
        Me.labelTitulo.ResourceKeyForTooltip = Nothing
        Me.labelTitulo.Size = New System.Drawing.Size(213, 20)
        Me.labelTitulo.TabIndex = 7
        Me.labelTitulo.TabStop = False
        Me.labelTitulo.Text = "Documentación a presentar"
        '
        'ToolTipPaso2
        '
        Me.ToolTipPaso2.AutoPopDelay = 20000
        Me.ToolTipPaso2.InitialDelay = 500
        Me.ToolTipPaso2.ReshowDelay = 100
        '
        'grpModificaciones
        '
        Me.grpModificaciones.AllowChangeColor = False
        Me.grpModificaciones.Checked = False
        Me.grpModificaciones.CheckVisible = True
        Me.grpModificaciones.Controls.Add(Me.labelDocAModificar)
        Me.grpModificaciones.Controls.Add(Me.cmbDocumentos)
        Me.grpModificaciones.Controls.Add(Me.labelModDocVisada)
        Me.grpModificaciones.Controls.Add(Me.chkCambiosNonEdif)
        Me.grpModificaciones.Controls.Add(Me.chkCambiosEdif)
        Me.grpModificaciones.Controls.Add(Me.chkAdicional)
        Me.grpModificaciones.Controls.Add(Me.LabelSelDocumentacion)
        Me.grpModificaciones.enabled = True
        Me.grpModificaciones.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpModificaciones.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.grpModificaciones.Location = New System.Drawing.Point(5, 86)
        Me.grpModificaciones.Name = "grpModificaciones"
        Me.grpModificaciones.PictureLocation = New System.Drawing.Point(176, 0)
        Me.grpModificaciones.PictureSize = New System.Drawing.Size(12, 12)
        Me.grpModificaciones.PictureTag = Nothing
        Me.grpModificaciones.PictureVisible = True
        Me.grpModificaciones.Size = New System.Drawing.Size(631, 114)
        Me.grpModificaciones.TabIndex = 27
        Me.grpModificaciones.TabStop = False
        Me.grpModificaciones.text = "Presenta modificacións sobre documentación visada"
        Me.grpModificaciones.text = "Presenta modificacións sobre documentación visada"
        Me.grpModificaciones.UseLabelTitle = True
        '
        'labelDocAModificar
        '
        Me.labelDocAModificar.AllowChangeColor = False
        Me.labelDocAModificar.BackColor = System.Drawing.SystemColors.Control
        Me.labelDocAModificar.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDocAModificar.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelDocAModificar.Location = New System.Drawing.Point(251, 23)
        Me.labelDocAModificar.Multiline = True
        Me.labelDocAModificar.Name = "labelDocAModificar"
        Me.labelDocAModificar.ReadOnly = True
        Me.labelDocAModificar.ResourceKeyForTooltip = Nothing
        Me.labelDocAModificar.Size = New System.Drawing.Size(374, 15)
        Me.labelDocAModificar.TabIndex = 254
        Me.labelDocAModificar.TabStop = False
        '
        'cmbDocumentos
        '
        Me.cmbDocumentos.AllowChangeColor = False
        Me.cmbDocumentos.AutoComplete = False
        Me.cmbDocumentos.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.cmbDocumentos.DisplayMember = Nothing
        Me.cmbDocumentos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDocumentos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.cmbDocumentos.FormattingEnabled = True
        Me.cmbDocumentos.Location = New System.Drawing.Point(251, 19)
        Me.cmbDocumentos.Name = "cmbDocumentos"
        Me.cmbDocumentos.ResourceKeyForTooltip = Nothing
        Me.cmbDocumentos.Size = New System.Drawing.Size(374, 24)
        Me.cmbDocumentos.TabIndex = 247
        Me.cmbDocumentos.ValueMember = Nothing
        '
        'labelModDocVisada
        '
        Me.labelModDocVisada.AllowChangeColor = False
        Me.labelModDocVisada.BackColor = System.Drawing.SystemColors.Control
        Me.labelModDocVisada.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelModDocVisada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelModDocVisada.Location = New System.Drawing.Point(15, 48)
        Me.labelModDocVisada.Multiline = True
        Me.labelModDocVisada.Name = "labelModDocVisada"
        Me.labelModDocVisada.ReadOnly = True
        Me.labelModDocVisada.ResourceKeyForTooltip = Nothing
        Me.labelModDocVisada.Size = New System.Drawing.Size(265, 20)
        Me.labelModDocVisada.TabIndex = 252
        Me.labelModDocVisada.TabStop = False
        Me.labelModDocVisada.Text = "Modificaciones sobre documentación visada"
        '
        'chkCambiosNonEdif
        '
        Me.chkCambiosNonEdif.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkCambiosNonEdif.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkCambiosNonEdif.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.chkCambiosNonEdif.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(142, Byte), Integer))
        Me.chkCambiosNonEdif.Location = New System.Drawing.Point(216, 68)
        Me.chkCambiosNonEdif.Name = "chkCambiosNonEdif"
        Me.chkCambiosNonEdif.ResourceKeyForTooltip = Nothing
        Me.chkCambiosNonEdif.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkCambiosNonEdif.Size = New System.Drawing.Size(152, 16)
        Me.chkCambiosNonEdif.TabIndex = 249
        Me.chkCambiosNonEdif.Text = "Non afectan a edificación"
        '
        'chkCambiosEdif
        '
        Me.chkCambiosEdif.AllowChangeColor = False
        Me.chkCambiosEdif.Checked = False
        Me.chkCambiosEdif.CheckVisible = True
        Me.chkCambiosEdif.Controls.Add(Me.rbtModificacionesNoSustanciales)
        Me.chkCambiosEdif.Controls.Add(Me.rbtModificacionesSustanciales)
        Me.chkCambiosEdif.enabled = True
        Me.chkCambiosEdif.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkCambiosEdif.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.chkCambiosEdif.Location = New System.Drawing.Point(13, 69)
        Me.chkCambiosEdif.Name = "chkCambiosEdif"
        Me.chkCambiosEdif.PictureLocation = New System.Drawing.Point(176, 0)
        Me.chkCambiosEdif.PictureSize = New System.Drawing.Size(12, 12)
        Me.chkCambiosEdif.PictureTag = Nothing
        Me.chkCambiosEdif.PictureVisible = True
        Me.chkCambiosEdif.Size = New System.Drawing.Size(192, 36)
        Me.chkCambiosEdif.TabIndex = 253
        Me.chkCambiosEdif.TabStop = False
        Me.chkCambiosEdif.text = "Afectan a edificación"
        Me.chkCambiosEdif.text = "Afectan a edificación"
        Me.chkCambiosEdif.UseLabelTitle = True
        '
        'rbtModificacionesNoSustanciales
        '
        Me.rbtModificacionesNoSustanciales.AutoSize = True
        Me.rbtModificacionesNoSustanciales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtModificacionesNoSustanciales.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.rbtModificacionesNoSustanciales.Location = New System.Drawing.Point(93, 14)
        Me.rbtModificacionesNoSustanciales.Name = "rbtModificacionesNoSustanciales"
        Me.rbtModificacionesNoSustanciales.ResourceKeyForTooltip = Nothing
        Me.rbtModificacionesNoSustanciales.Size = New System.Drawing.Size(105, 18)
        Me.rbtModificacionesNoSustanciales.TabIndex = 3
        Me.rbtModificacionesNoSustanciales.TabStop = True
        Me.rbtModificacionesNoSustanciales.Text = "No sustanciales"
        Me.rbtModificacionesNoSustanciales.UseVisualStyleBackColor = True
        '
        'rbtModificacionesSustanciales
        '
        Me.rbtModificacionesSustanciales.AutoSize = True
        Me.rbtModificacionesSustanciales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtModificacionesSustanciales.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.rbtModificacionesSustanciales.Location = New System.Drawing.Point(7, 14)
        Me.rbtModificacionesSustanciales.Name = "rbtModificacionesSustanciales"
        Me.rbtModificacionesSustanciales.ResourceKeyForTooltip = Nothing
        Me.rbtModificacionesSustanciales.Size = New System.Drawing.Size(90, 18)
        Me.rbtModificacionesSustanciales.TabIndex = 2
        Me.rbtModificacionesSustanciales.TabStop = True
        Me.rbtModificacionesSustanciales.Text = "Sustanciales"
        Me.rbtModificacionesSustanciales.UseVisualStyleBackColor = True
        '
        'chkAdicional
        '
        Me.chkAdicional.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkAdicional.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkAdicional.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.chkAdicional.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(142, Byte), Integer))
        Me.chkAdicional.Location = New System.Drawing.Point(374, 69)
        Me.chkAdicional.Name = "chkAdicional"
        Me.chkAdicional.ResourceKeyForTooltip = Nothing
        Me.chkAdicional.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkAdicional.Size = New System.Drawing.Size(156, 15)
        Me.chkAdicional.TabIndex = 250
        Me.chkAdicional.Text = "Documentación adicional"
        '
        'LabelSelDocumentacion
        '
        Me.LabelSelDocumentacion.AllowChangeColor = False
        Me.LabelSelDocumentacion.BackColor = System.Drawing.SystemColors.Control
        Me.LabelSelDocumentacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelSelDocumentacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelSelDocumentacion.Location = New System.Drawing.Point(15, 23)
        Me.LabelSelDocumentacion.Multiline = True
        Me.LabelSelDocumentacion.Name = "LabelSelDocumentacion"
        Me.LabelSelDocumentacion.ReadOnly = True
        Me.LabelSelDocumentacion.ResourceKeyForTooltip = Nothing
        Me.LabelSelDocumentacion.Size = New System.Drawing.Size(230, 17)
        Me.LabelSelDocumentacion.TabIndex = 246
        Me.LabelSelDocumentacion.TabStop = False
        Me.LabelSelDocumentacion.Text = "Seleccione documentación a modificar"
        '
        'grpNuevaDocumentacion
        '
        Me.grpNuevaDocumentacion.AllowChangeColor = False
        Me.grpNuevaDocumentacion.Checked = False
        Me.grpNuevaDocumentacion.CheckVisible = True
        Me.grpNuevaDocumentacion.Controls.Add(Me.chkListDocumentoNuevo)
        Me.grpNuevaDocumentacion.enabled = True
        Me.grpNuevaDocumentacion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpNuevaDocumentacion.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.grpNuevaDocumentacion.Location = New System.Drawing.Point(5, 206)
        Me.grpNuevaDocumentacion.Name = "grpNuevaDocumentacion"
        Me.grpNuevaDocumentacion.PictureLocation = New System.Drawing.Point(176, 0)
        Me.grpNuevaDocumentacion.PictureSize = New System.Drawing.Size(12, 12)
        Me.grpNuevaDocumentacion.PictureTag = Nothing
        Me.grpNuevaDocumentacion.PictureVisible = True
        Me.grpNuevaDocumentacion.Size = New System.Drawing.Size(631, 107)
        Me.grpNuevaDocumentacion.TabIndex = 28
        Me.grpNuevaDocumentacion.TabStop = False
        Me.grpNuevaDocumentacion.text = "Presenta una nueva fase de redacción de proyecto"
        Me.grpNuevaDocumentacion.text = "Presenta una nueva fase de redacción de proyecto"
        Me.grpNuevaDocumentacion.UseLabelTitle = True
        '
        'grpDocumentosTecnicos
        '
        Me.grpDocumentosTecnicos.AllowChangeColor = False
        Me.grpDocumentosTecnicos.Checked = False
        Me.grpDocumentosTecnicos.CheckVisible = True
        Me.grpDocumentosTecnicos.Controls.Add(Me.chkListDocumentosTecnicos)
        Me.grpDocumentosTecnicos.enabled = True
        Me.grpDocumentosTecnicos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpDocumentosTecnicos.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.grpDocumentosTecnicos.Location = New System.Drawing.Point(5, 319)
        Me.grpDocumentosTecnicos.Name = "grpDocumentosTecnicos"
        Me.grpDocumentosTecnicos.PictureLocation = New System.Drawing.Point(176, 0)
        Me.grpDocumentosTecnicos.PictureSize = New System.Drawing.Size(12, 12)
        Me.grpDocumentosTecnicos.PictureTag = Nothing
        Me.grpDocumentosTecnicos.PictureVisible = True
        Me.grpDocumentosTecnicos.Size = New System.Drawing.Size(631, 107)
        Me.grpDocumentosTecnicos.TabIndex = 29
        Me.grpDocumentosTecnicos.TabStop = False
        Me.grpDocumentosTecnicos.text = ""
        Me.grpDocumentosTecnicos.UseLabelTitle = True
        '
        'labelAviso
        '
        Me.labelAviso.AllowChangeColor = False
        Me.labelAviso.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelAviso.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAviso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelAviso.ForeColor = System.Drawing.Color.Red
        Me.labelAviso.Location = New System.Drawing.Point(269, 12)
        Me.labelAviso.Multiline = True
        Me.labelAviso.Name = "labelAviso"
        Me.labelAviso.ReadOnly = True
        Me.labelAviso.ResourceKeyForTooltip = Nothing
        Me.labelAviso.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.labelAviso.Size = New System.Drawing.Size(340, 20)
        Me.labelAviso.TabIndex = 30
        Me.labelAviso.TabStop = False
        '
        'WizardDocumentoNuevo2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpDocumentacion)
        Me.Controls.Add(Me.labelAviso)
        Me.Controls.Add(Me.grpDocumentosTecnicos)
        Me.Controls.Add(Me.grpNuevaDocumentacion)
        Me.Controls.Add(Me.grpModificaciones)
        Me.Controls.Add(Me.labelTitulo)
        Me.Name = "WizardDocumentoNuevo2"
        Me.Size = New System.Drawing.Size(650, 463)
        Me.grpDocumentacion.ResumeLayout(False)
        Me.grpDocumentacion.PerformLayout()
        CType(Me.picDirEjecucion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picDirObra, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picProyecto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picCoordSS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpModificaciones.ResumeLayout(False)
        Me.grpModificaciones.PerformLayout()
        Me.chkCambiosEdif.ResumeLayout(False)
        Me.chkCambiosEdif.PerformLayout()
        Me.grpNuevaDocumentacion.ResumeLayout(False)
        Me.grpDocumentosTecnicos.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
