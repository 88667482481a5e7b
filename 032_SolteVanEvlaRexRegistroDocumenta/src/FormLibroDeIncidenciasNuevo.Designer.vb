Partial Class FormLibroDeIncidenciasNuevo

#Region "Dispose"

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region " Component Designer generated code "

    Friend WithEvents GridLibros As System.Windows.Forms.DataGridView

    Friend WithEvents grpDatosGestion As Gui.Forms.WinGroupBox
    Friend WithEvents cmbEstatus As Gui.Forms.WinComboBox
    Friend WithEvents LabelEstatus As Gui.Forms.WinLabel
    Friend WithEvents LabelNumeroLibrosGenerados As Gui.Forms.WinLabel
    Friend WithEvents txtMotivoAnulacion As Gui.Forms.WinTextBox
    Friend WithEvents labelMotivoAnulacion As Gui.Forms.WinLabel
    Friend WithEvents labelAdvertencia As Gui.Forms.WinLabel

    Friend WithEvents WinDateTimePickerFecha As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinLabelFecha As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxAutoridaLR As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelOficina As Gui.Forms.WinLabel
    Friend WithEvents picIconoPdf As Gui.Forms.WinPictureBox
    Friend WithEvents LabelEnlaceArchivo As Gui.Forms.WinLinkLabel
    Friend WithEvents LabelFormato As Gui.Forms.WinLabel
    Friend WithEvents WinLabelColegio As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxDelegacion As Gui.Forms.WinTextBox
    Friend WithEvents cmbFormato As Gui.Forms.WinComboBox
    Friend WithEvents WinLabelAutorPlanSeguridad As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxAutorPlanSeguridad As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelFPrestacion As Gui.Forms.WinLabel
    Friend WithEvents WinLabelFAprobacion As Gui.Forms.WinLabel
    Friend WithEvents WinLabelCoordinadorSSObra As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxCoordinadorSSObra As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelAutoridadLR As Gui.Forms.WinLabel
    Friend WithEvents WinLabelDireccionF As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxDireccionF As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelConstructor As Gui.Forms.WinLabel
    Friend WithEvents WinLabelExpediente As Gui.Forms.WinLabel
    Friend WithEvents WinLabelExpedienteDato As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxConstructor As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelPropiedad As Gui.Forms.WinLabel
    Friend WithEvents TextBoxPropietarios As Gui.Forms.WinTextBox
    Friend WithEvents WinDateTimePickerPresentacion As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinDateTimePickerAprobacion As Gui.Forms.WinDateTimePicker
    Friend WithEvents LabelNumeroanual As Gui.Forms.WinLabel
    Friend WithEvents TextBoxNumero As Gui.Forms.WinTextBox
    Friend WithEvents WinTextBoxColegio As Gui.Forms.WinTextBox
    Friend WithEvents LabelMotivoSolicitud As Gui.Forms.WinLabel
    Friend WithEvents txtMotivoSolicitud As Gui.Forms.WinTextBox
    Friend WithEvents labelProyectista As Gui.Forms.WinLabel
    Friend WithEvents TextBoxProyectista As Gui.Forms.WinTextBox
    Friend WithEvents LabelNumeroOrden As Gui.Forms.WinLabel
    Friend WithEvents TextBoxNumeroAnual As Gui.Forms.WinTextBox
    Friend WithEvents LabelAparejador As Gui.Forms.WinLabel
    Friend WithEvents TextBoxDirectorEjecucion As Gui.Forms.WinTextBox
    Friend WithEvents WinTextBoxOficinaSP As Gui.Forms.WinTextBox
    Friend WithEvents WinTextBoxCoordinadorSSProyecto As Gui.Forms.WinTextBox
    Friend WithEvents grpDatosLibro As Gui.Forms.WinGroupBox
    Friend WithEvents WinLabelCoordinadorSSProyecto As Gui.Forms.WinLabel
    Friend WithEvents WinLabelAutorEssProyecto As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxAutorSSproyecto As Gui.Forms.WinTextBox

#End Region

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents WinButtonGuardar As Gui.Forms.WinButton
    Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents PrintPreviewDialogLIncidencias As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents LabelTitulo As Gui.Forms.WinLabel
    Friend WithEvents TextBoxTitulo As Gui.Forms.WinTextBox
    Friend WithEvents PrintPreviewDialogLibroIncidencias As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents WinLabelSituacionDato As Gui.Forms.WinLabel
    Friend WithEvents WinLabelSituacion As Gui.Forms.WinLabel
    Friend WithEvents checkBoxImpreso As Gui.Forms.WinCheckBox
    'NOTE: The following procedure is required by the Windows Form Designer

    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormLibroDeIncidenciasNuevo))
        Dim DataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.LabelTitulo = New Gui.Forms.WinLabel()
        Me.TextBoxTitulo = New Gui.Forms.WinTextBox()
        Me.WinButtonGuardar = New Gui.Forms.WinButton()
        Me.WinButtonCancelar = New Gui.Forms.WinButton()
        Me.PrintPreviewDialogLibroIncidencias = New System.Windows.Forms.PrintPreviewDialog()
        Me.WinLabelSituacionDato = New Gui.Forms.WinLabel()
        Me.WinLabelSituacion = New Gui.Forms.WinLabel()
        Me.checkBoxImpreso = New Gui.Forms.WinCheckBox()
        Me.GridLibros = New System.Windows.Forms.DataGridView()
        Me.grpDatosGestion = New Gui.Forms.WinGroupBox()
        Me.txtMotivoAnulacion = New Gui.Forms.WinTextBox()
        Me.labelMotivoAnulacion = New Gui.Forms.WinLabel()
        Me.cmbEstatus = New Gui.Forms.WinComboBox()
        Me.LabelEstatus = New Gui.Forms.WinLabel()
        Me.WinDateTimePickerFecha = New Gui.Forms.WinDateTimePicker()
        Me.WinLabelFecha = New Gui.Forms.WinLabel()
        Me.LabelNumeroLibrosGenerados = New Gui.Forms.WinLabel()
        Me.labelAdvertencia = New Gui.Forms.WinLabel()
        Me.WinTextBoxAutoridaLR = New Gui.Forms.WinTextBox()
        Me.WinLabelOficina = New Gui.Forms.WinLabel()
        Me.picIconoPdf = New Gui.Forms.WinPictureBox()
        Me.LabelEnlaceArchivo = New Gui.Forms.WinLinkLabel()
        Me.LabelFormato = New Gui.Forms.WinLabel()
        Me.WinLabelColegio = New Gui.Forms.WinLabel()
        Me.WinTextBoxDelegacion = New Gui.Forms.WinTextBox()
        Me.cmbFormato = New Gui.Forms.WinComboBox()
        Me.WinLabelAutorPlanSeguridad = New Gui.Forms.WinLabel()
        Me.WinTextBoxAutorPlanSeguridad = New Gui.Forms.WinTextBox()
        Me.WinLabelFPrestacion = New Gui.Forms.WinLabel()
        Me.WinLabelFAprobacion = New Gui.Forms.WinLabel()
        Me.WinLabelCoordinadorSSObra = New Gui.Forms.WinLabel()
        Me.WinTextBoxCoordinadorSSObra = New Gui.Forms.WinTextBox()
        Me.WinLabelAutoridadLR = New Gui.Forms.WinLabel()
        Me.WinLabelDireccionF = New Gui.Forms.WinLabel()
        Me.WinTextBoxDireccionF = New Gui.Forms.WinTextBox()
        Me.WinLabelConstructor = New Gui.Forms.WinLabel()
        Me.WinLabelExpediente = New Gui.Forms.WinLabel()
        Me.WinLabelExpedienteDato = New Gui.Forms.WinLabel()
        Me.WinTextBoxConstructor = New Gui.Forms.WinTextBox()
        Me.WinLabelPropiedad = New Gui.Forms.WinLabel()
        Me.TextBoxPropietarios = New Gui.Forms.WinTextBox()
        Me.WinDateTimePickerPresentacion = New Gui.Forms.WinDateTimePicker()
        Me.WinDateTimePickerAprobacion = New Gui.Forms.WinDateTimePicker()
        Me.LabelNumeroanual = New Gui.Forms.WinLabel()
        Me.TextBoxNumero = New Gui.Forms.WinTextBox()
        Me.WinTextBoxColegio = New Gui.Forms.WinTextBox()
        Me.LabelMotivoSolicitud = New Gui.Forms.WinLabel()
        Me.txtMotivoSolicitud = New Gui.Forms.WinTextBox()
        Me.labelProyectista = New Gui.Forms.WinLabel()
        Me.TextBoxProyectista = New Gui.Forms.WinTextBox()
        Me.LabelNumeroOrden = New Gui.Forms.WinLabel()
        Me.TextBoxNumeroAnual = New Gui.Forms.WinTextBox()
        Me.LabelAparejador = New Gui.Forms.WinLabel()
        Me.TextBoxDirectorEjecucion = New Gui.Forms.WinTextBox()
        Me.WinTextBoxOficinaSP = New Gui.Forms.WinTextBox()
        Me.WinTextBoxCoordinadorSSProyecto = New Gui.Forms.WinTextBox()
        Me.grpDatosLibro = New Gui.Forms.WinGroupBox()
        Me.WinLabelAutorEssProyecto = New Gui.Forms.WinLabel()
        Me.WinTextBoxAutorSSproyecto = New Gui.Forms.WinTextBox()
        Me.WinLabelCoordinadorSSProyecto = New Gui.Forms.WinLabel()
        CType(Me.GridLibros, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDatosGestion.SuspendLayout()
        CType(Me.picIconoPdf, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDatosLibro.SuspendLayout()
        Me.SuspendLayout()
        '
        'LabelTitulo
        '
        Me.LabelTitulo.AllowChangeColor = False
        Me.LabelTitulo.BackColor = System.Drawing.SystemColors.Window
        Me.LabelTitulo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelTitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelTitulo.Location = New System.Drawing.Point(16, 29)
        Me.LabelTitulo.Multiline = True
        Me.LabelTitulo.Name = "LabelTitulo"
        Me.LabelTitulo.ReadOnly = True
        Me.LabelTitulo.ResourceKeyForTooltip = Nothing
        Me.LabelTitulo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelTitulo.Size = New System.Drawing.Size(64, 21)
        Me.LabelTitulo.TabIndex = 4
        Me.LabelTitulo.TabStop = False
        Me.LabelTitulo.Text = "Obra:"
        '
        'TextBoxTitulo
        '
        Me.TextBoxTitulo.AllowChangeColor = False
        Me.TextBoxTitulo.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxTitulo.DecimalNumber = 0.0R
        Me.TextBoxTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxTitulo.Location = New System.Drawing.Point(88, 29)
        Me.TextBoxTitulo.MaxLength = 250
        Me.TextBoxTitulo.Name = "TextBoxTitulo"
        Me.TextBoxTitulo.NumberOfDecimalDigits = 2
        Me.TextBoxTitulo.ResourceKeyForTooltip = Nothing
        Me.TextBoxTitulo.Size = New System.Drawing.Size(650, 24)
        Me.TextBoxTitulo.StoreDecimalNumber = False
        Me.TextBoxTitulo.TabIndex = 52
        '
        'WinButtonGuardar
        '
        Me.WinButtonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonGuardar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinButtonGuardar.Location = New System.Drawing.Point(404, 595)
        Me.WinButtonGuardar.Name = "WinButtonGuardar"
        Me.WinButtonGuardar.ResourceKeyForBgImage = Nothing
        Me.WinButtonGuardar.ResourceKeyForTooltip = Nothing
        Me.WinButtonGuardar.Size = New System.Drawing.Size(144, 20)
        Me.WinButtonGuardar.TabIndex = 8
        Me.WinButtonGuardar.Text = "Guardar"
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(574, 595)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(136, 20)
        Me.WinButtonCancelar.TabIndex = 9
        Me.WinButtonCancelar.Text = "Cancelar"
        '
        'PrintPreviewDialogLibroIncidencias
        '
        Me.PrintPreviewDialogLibroIncidencias.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogLibroIncidencias.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogLibroIncidencias.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialogLibroIncidencias.Enabled = True
        Me.PrintPreviewDialogLibroIncidencias.Icon = CType(resources.GetObject("PrintPreviewDialogLibroIncidencias.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialogLibroIncidencias.Name = "PrintPreviewDialogLibroIncidencias"
        Me.PrintPreviewDialogLibroIncidencias.Visible = False
        '
        'WinLabelSituacionDato
        '
        Me.WinLabelSituacionDato.AllowChangeColor = False
        Me.WinLabelSituacionDato.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelSituacionDato.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelSituacionDato.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelSituacionDato.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelSituacionDato.Location = New System.Drawing.Point(88, 53)
        Me.WinLabelSituacionDato.Multiline = True
        Me.WinLabelSituacionDato.Name = "WinLabelSituacionDato"
        Me.WinLabelSituacionDato.ReadOnly = True
        Me.WinLabelSituacionDato.ResourceKeyForTooltip = Nothing
        Me.WinLabelSituacionDato.Size = New System.Drawing.Size(650, 42)
        Me.WinLabelSituacionDato.TabIndex = 40
        Me.WinLabelSituacionDato.TabStop = False
        '
        'WinLabelSituacion
        '
        Me.WinLabelSituacion.AllowChangeColor = False
        Me.WinLabelSituacion.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelSituacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelSituacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelSituacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelSituacion.Location = New System.Drawing.Point(16, 53)
        Me.WinLabelSituacion.Multiline = True
        Me.WinLabelSituacion.Name = "WinLabelSituacion"
        Me.WinLabelSituacion.ReadOnly = True
        Me.WinLabelSituacion.ResourceKeyForTooltip = Nothing
        Me.WinLabelSituacion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.WinLabelSituacion.Size = New System.Drawing.Size(64, 21)
        Me.WinLabelSituacion.TabIndex = 41
        Me.WinLabelSituacion.TabStop = False
        Me.WinLabelSituacion.Text = "Situación:"
        '
        'checkBoxImpreso
        '
        Me.checkBoxImpreso.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxImpreso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkBoxImpreso.Location = New System.Drawing.Point(520, 15)
        Me.checkBoxImpreso.Name = "checkBoxImpreso"
        Me.checkBoxImpreso.ResourceKeyForTooltip = Nothing
        Me.checkBoxImpreso.Size = New System.Drawing.Size(70, 30)
        Me.checkBoxImpreso.TabIndex = 11
        Me.checkBoxImpreso.Text = "Impreso"
        '
        'GridLibros
        '
        Me.GridLibros.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.GridLibros.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GridLibros.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle
        Me.GridLibros.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.GridLibros.DefaultCellStyle = DataGridViewCellStyle2
        Me.GridLibros.Location = New System.Drawing.Point(16, 101)
        Me.GridLibros.MultiSelect = False
        Me.GridLibros.Name = "GridLibros"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GridLibros.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.GridLibros.RowHeadersVisible = False
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.GridLibros.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.GridLibros.Size = New System.Drawing.Size(722, 90)
        Me.GridLibros.TabIndex = 49
        '
        'grpDatosGestion
        '
        Me.grpDatosGestion.AllowChangeColor = False
        Me.grpDatosGestion.Controls.Add(Me.txtMotivoAnulacion)
        Me.grpDatosGestion.Controls.Add(Me.labelMotivoAnulacion)
        Me.grpDatosGestion.Controls.Add(Me.cmbEstatus)
        Me.grpDatosGestion.Controls.Add(Me.LabelEstatus)
        Me.grpDatosGestion.Controls.Add(Me.checkBoxImpreso)
        Me.grpDatosGestion.Controls.Add(Me.WinDateTimePickerFecha)
        Me.grpDatosGestion.Controls.Add(Me.WinLabelFecha)
        Me.grpDatosGestion.enabled = True
        Me.grpDatosGestion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpDatosGestion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.grpDatosGestion.Location = New System.Drawing.Point(19, 513)
        Me.grpDatosGestion.Name = "grpDatosGestion"
        Me.grpDatosGestion.Size = New System.Drawing.Size(719, 76)
        Me.grpDatosGestion.TabIndex = 51
        Me.grpDatosGestion.TabStop = False
        Me.grpDatosGestion.text = "Datos gestión"
        Me.grpDatosGestion.text = "Datos gestión"
        Me.grpDatosGestion.UseLabelTitle = True
        '
        'txtMotivoAnulacion
        '
        Me.txtMotivoAnulacion.AllowChangeColor = False
        Me.txtMotivoAnulacion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtMotivoAnulacion.DecimalNumber = 0.0R
        Me.txtMotivoAnulacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtMotivoAnulacion.Location = New System.Drawing.Point(126, 45)
        Me.txtMotivoAnulacion.MaxLength = 250
        Me.txtMotivoAnulacion.Name = "txtMotivoAnulacion"
        Me.txtMotivoAnulacion.NumberOfDecimalDigits = 2
        Me.txtMotivoAnulacion.ResourceKeyForTooltip = Nothing
        Me.txtMotivoAnulacion.Size = New System.Drawing.Size(574, 24)
        Me.txtMotivoAnulacion.StoreDecimalNumber = False
        Me.txtMotivoAnulacion.TabIndex = 12
        '
        'labelMotivoAnulacion
        '
        Me.labelMotivoAnulacion.AllowChangeColor = False
        Me.labelMotivoAnulacion.BackColor = System.Drawing.SystemColors.Window
        Me.labelMotivoAnulacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMotivoAnulacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelMotivoAnulacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelMotivoAnulacion.Location = New System.Drawing.Point(6, 45)
        Me.labelMotivoAnulacion.Multiline = True
        Me.labelMotivoAnulacion.Name = "labelMotivoAnulacion"
        Me.labelMotivoAnulacion.ReadOnly = True
        Me.labelMotivoAnulacion.ResourceKeyForTooltip = Nothing
        Me.labelMotivoAnulacion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labelMotivoAnulacion.Size = New System.Drawing.Size(116, 21)
        Me.labelMotivoAnulacion.TabIndex = 57
        Me.labelMotivoAnulacion.TabStop = False
        Me.labelMotivoAnulacion.Text = "Motivo anulación:"
        '
        'cmbEstatus
        '
        Me.cmbEstatus.AllowChangeColor = False
        Me.cmbEstatus.AutoComplete = False
        Me.cmbEstatus.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.cmbEstatus.DisplayMember = Nothing
        Me.cmbEstatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEstatus.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.cmbEstatus.FormattingEnabled = True
        Me.cmbEstatus.Location = New System.Drawing.Point(126, 21)
        Me.cmbEstatus.Name = "cmbEstatus"
        Me.cmbEstatus.ResourceKeyForTooltip = Nothing
        Me.cmbEstatus.Size = New System.Drawing.Size(141, 24)
        Me.cmbEstatus.TabIndex = 9
        Me.cmbEstatus.TextoPrimerElemento = ""
        Me.cmbEstatus.ValueMember = Nothing
        '
        'LabelEstatus
        '
        Me.LabelEstatus.AllowChangeColor = False
        Me.LabelEstatus.BackColor = System.Drawing.SystemColors.Window
        Me.LabelEstatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEstatus.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelEstatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelEstatus.Location = New System.Drawing.Point(6, 21)
        Me.LabelEstatus.Multiline = True
        Me.LabelEstatus.Name = "LabelEstatus"
        Me.LabelEstatus.ReadOnly = True
        Me.LabelEstatus.ResourceKeyForTooltip = Nothing
        Me.LabelEstatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelEstatus.Size = New System.Drawing.Size(114, 21)
        Me.LabelEstatus.TabIndex = 55
        Me.LabelEstatus.TabStop = False
        Me.LabelEstatus.Text = "Estado:"
        '
        'WinDateTimePickerFecha
        '
        Me.WinDateTimePickerFecha.AllowChangeColor = False
        Me.WinDateTimePickerFecha.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.WinDateTimePickerFecha.CurrentEditionMode = Gui.EditionModes.None
        Me.WinDateTimePickerFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFecha.Location = New System.Drawing.Point(388, 18)
        Me.WinDateTimePickerFecha.Name = "WinDateTimePickerFecha"
        Me.WinDateTimePickerFecha.ShowCheckBox = True
        Me.WinDateTimePickerFecha.Size = New System.Drawing.Size(120, 24)
        Me.WinDateTimePickerFecha.TabIndex = 94
        '
        'WinLabelFecha
        '
        Me.WinLabelFecha.AllowChangeColor = False
        Me.WinLabelFecha.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelFecha.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelFecha.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelFecha.Location = New System.Drawing.Point(273, 18)
        Me.WinLabelFecha.Multiline = True
        Me.WinLabelFecha.Name = "WinLabelFecha"
        Me.WinLabelFecha.ReadOnly = True
        Me.WinLabelFecha.ResourceKeyForTooltip = Nothing
        Me.WinLabelFecha.Size = New System.Drawing.Size(109, 20)
        Me.WinLabelFecha.TabIndex = 93
        Me.WinLabelFecha.TabStop = False
        Me.WinLabelFecha.Text = "Fecha Recepción:"
        '
        'LabelNumeroLibrosGenerados
        '
        Me.LabelNumeroLibrosGenerados.AllowChangeColor = False
        Me.LabelNumeroLibrosGenerados.BackColor = System.Drawing.SystemColors.Window
        Me.LabelNumeroLibrosGenerados.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelNumeroLibrosGenerados.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelNumeroLibrosGenerados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelNumeroLibrosGenerados.Location = New System.Drawing.Point(19, 5)
        Me.LabelNumeroLibrosGenerados.Multiline = True
        Me.LabelNumeroLibrosGenerados.Name = "LabelNumeroLibrosGenerados"
        Me.LabelNumeroLibrosGenerados.ReadOnly = True
        Me.LabelNumeroLibrosGenerados.ResourceKeyForTooltip = Nothing
        Me.LabelNumeroLibrosGenerados.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelNumeroLibrosGenerados.Size = New System.Drawing.Size(597, 21)
        Me.LabelNumeroLibrosGenerados.TabIndex = 52
        Me.LabelNumeroLibrosGenerados.TabStop = False
        Me.LabelNumeroLibrosGenerados.Text = "No hay ningún libro generado"
        '
        'labelAdvertencia
        '
        Me.labelAdvertencia.AllowChangeColor = False
        Me.labelAdvertencia.BackColor = System.Drawing.SystemColors.Window
        Me.labelAdvertencia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAdvertencia.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelAdvertencia.ForeColor = System.Drawing.Color.Red
        Me.labelAdvertencia.Location = New System.Drawing.Point(19, 623)
        Me.labelAdvertencia.Multiline = True
        Me.labelAdvertencia.Name = "labelAdvertencia"
        Me.labelAdvertencia.ReadOnly = True
        Me.labelAdvertencia.ResourceKeyForTooltip = Nothing
        Me.labelAdvertencia.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labelAdvertencia.Size = New System.Drawing.Size(600, 16)
        Me.labelAdvertencia.TabIndex = 58
        Me.labelAdvertencia.TabStop = False
        Me.labelAdvertencia.Text = "Introduzca los nombres de los agentes separados por el caracter | (Alt Gr + 1)"
        '
        'WinTextBoxAutoridaLR
        '
        Me.WinTextBoxAutoridaLR.AllowChangeColor = False
        Me.WinTextBoxAutoridaLR.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxAutoridaLR.DecimalNumber = 0.0R
        Me.WinTextBoxAutoridaLR.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxAutoridaLR.Location = New System.Drawing.Point(156, 323)
        Me.WinTextBoxAutoridaLR.MaxLength = 250
        Me.WinTextBoxAutoridaLR.Name = "WinTextBoxAutoridaLR"
        Me.WinTextBoxAutoridaLR.NumberOfDecimalDigits = 2
        Me.WinTextBoxAutoridaLR.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxAutoridaLR.Size = New System.Drawing.Size(430, 24)
        Me.WinTextBoxAutoridaLR.StoreDecimalNumber = False
        Me.WinTextBoxAutoridaLR.TabIndex = 84
        '
        'WinLabelOficina
        '
        Me.WinLabelOficina.AllowChangeColor = False
        Me.WinLabelOficina.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelOficina.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelOficina.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelOficina.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelOficina.Location = New System.Drawing.Point(4, 397)
        Me.WinLabelOficina.Multiline = True
        Me.WinLabelOficina.Name = "WinLabelOficina"
        Me.WinLabelOficina.ReadOnly = True
        Me.WinLabelOficina.ResourceKeyForTooltip = Nothing
        Me.WinLabelOficina.Size = New System.Drawing.Size(150, 20)
        Me.WinLabelOficina.TabIndex = 99
        Me.WinLabelOficina.TabStop = False
        Me.WinLabelOficina.Text = "Oficina supervisión:"
        '
        'picIconoPdf
        '
        Me.picIconoPdf.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picIconoPdf.Location = New System.Drawing.Point(8, 271)
        Me.picIconoPdf.Name = "picIconoPdf"
        Me.picIconoPdf.ResourceKeyForTooltip = Nothing
        Me.picIconoPdf.Size = New System.Drawing.Size(24, 24)
        Me.picIconoPdf.TabIndex = 74
        Me.picIconoPdf.TabStop = False
        '
        'LabelEnlaceArchivo
        '
        Me.LabelEnlaceArchivo.AutoSize = True
        Me.LabelEnlaceArchivo.Font = New System.Drawing.Font("Tahoma", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelEnlaceArchivo.IsBlinking = False
        Me.LabelEnlaceArchivo.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LabelEnlaceArchivo.Location = New System.Drawing.Point(39, 275)
        Me.LabelEnlaceArchivo.Name = "LabelEnlaceArchivo"
        Me.LabelEnlaceArchivo.ResourceKeyForTooltip = Nothing
        Me.LabelEnlaceArchivo.Size = New System.Drawing.Size(83, 16)
        Me.LabelEnlaceArchivo.TabIndex = 73
        Me.LabelEnlaceArchivo.TabStop = True
        Me.LabelEnlaceArchivo.Text = "Ver archivo"
        '
        'LabelFormato
        '
        Me.LabelFormato.AllowChangeColor = False
        Me.LabelFormato.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFormato.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFormato.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFormato.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFormato.Location = New System.Drawing.Point(428, 22)
        Me.LabelFormato.Multiline = True
        Me.LabelFormato.Name = "LabelFormato"
        Me.LabelFormato.ReadOnly = True
        Me.LabelFormato.ResourceKeyForTooltip = Nothing
        Me.LabelFormato.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelFormato.Size = New System.Drawing.Size(61, 21)
        Me.LabelFormato.TabIndex = 69
        Me.LabelFormato.TabStop = False
        Me.LabelFormato.Text = "Formato:"
        '
        'WinLabelColegio
        '
        Me.WinLabelColegio.AllowChangeColor = False
        Me.WinLabelColegio.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelColegio.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelColegio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelColegio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelColegio.Location = New System.Drawing.Point(6, 375)
        Me.WinLabelColegio.Multiline = True
        Me.WinLabelColegio.Name = "WinLabelColegio"
        Me.WinLabelColegio.ReadOnly = True
        Me.WinLabelColegio.ResourceKeyForTooltip = Nothing
        Me.WinLabelColegio.Size = New System.Drawing.Size(150, 20)
        Me.WinLabelColegio.TabIndex = 97
        Me.WinLabelColegio.TabStop = False
        Me.WinLabelColegio.Text = "Colegio:"
        '
        'WinTextBoxDelegacion
        '
        Me.WinTextBoxDelegacion.AllowChangeColor = False
        Me.WinTextBoxDelegacion.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxDelegacion.DecimalNumber = 0.0R
        Me.WinTextBoxDelegacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxDelegacion.Location = New System.Drawing.Point(388, 376)
        Me.WinTextBoxDelegacion.MaxLength = 250
        Me.WinTextBoxDelegacion.Name = "WinTextBoxDelegacion"
        Me.WinTextBoxDelegacion.NumberOfDecimalDigits = 2
        Me.WinTextBoxDelegacion.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxDelegacion.Size = New System.Drawing.Size(199, 24)
        Me.WinTextBoxDelegacion.StoreDecimalNumber = False
        Me.WinTextBoxDelegacion.TabIndex = 98
        '
        'cmbFormato
        '
        Me.cmbFormato.AllowChangeColor = False
        Me.cmbFormato.AutoComplete = False
        Me.cmbFormato.CurrentEditionMode = Gui.EditionModes.None
        Me.cmbFormato.DisplayMember = Nothing
        Me.cmbFormato.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFormato.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.cmbFormato.FormattingEnabled = True
        Me.cmbFormato.Location = New System.Drawing.Point(495, 22)
        Me.cmbFormato.Name = "cmbFormato"
        Me.cmbFormato.ResourceKeyForTooltip = Nothing
        Me.cmbFormato.Size = New System.Drawing.Size(92, 24)
        Me.cmbFormato.TabIndex = 1
        Me.cmbFormato.TextoPrimerElemento = ""
        Me.cmbFormato.ValueMember = Nothing
        '
        'WinLabelAutorPlanSeguridad
        '
        Me.WinLabelAutorPlanSeguridad.AllowChangeColor = False
        Me.WinLabelAutorPlanSeguridad.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelAutorPlanSeguridad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelAutorPlanSeguridad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelAutorPlanSeguridad.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelAutorPlanSeguridad.Location = New System.Drawing.Point(5, 299)
        Me.WinLabelAutorPlanSeguridad.Multiline = True
        Me.WinLabelAutorPlanSeguridad.Name = "WinLabelAutorPlanSeguridad"
        Me.WinLabelAutorPlanSeguridad.ReadOnly = True
        Me.WinLabelAutorPlanSeguridad.ResourceKeyForTooltip = Nothing
        Me.WinLabelAutorPlanSeguridad.Size = New System.Drawing.Size(150, 20)
        Me.WinLabelAutorPlanSeguridad.TabIndex = 79
        Me.WinLabelAutorPlanSeguridad.TabStop = False
        Me.WinLabelAutorPlanSeguridad.Text = "Autor plan de seguridad:"
        '
        'WinTextBoxAutorPlanSeguridad
        '
        Me.WinTextBoxAutorPlanSeguridad.AllowChangeColor = False
        Me.WinTextBoxAutorPlanSeguridad.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxAutorPlanSeguridad.DecimalNumber = 0.0R
        Me.WinTextBoxAutorPlanSeguridad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxAutorPlanSeguridad.Location = New System.Drawing.Point(156, 299)
        Me.WinTextBoxAutorPlanSeguridad.MaxLength = 250
        Me.WinTextBoxAutorPlanSeguridad.Name = "WinTextBoxAutorPlanSeguridad"
        Me.WinTextBoxAutorPlanSeguridad.NumberOfDecimalDigits = 2
        Me.WinTextBoxAutorPlanSeguridad.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxAutorPlanSeguridad.Size = New System.Drawing.Size(430, 24)
        Me.WinTextBoxAutorPlanSeguridad.StoreDecimalNumber = False
        Me.WinTextBoxAutorPlanSeguridad.TabIndex = 80
        '
        'WinLabelFPrestacion
        '
        Me.WinLabelFPrestacion.AllowChangeColor = False
        Me.WinLabelFPrestacion.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelFPrestacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelFPrestacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelFPrestacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelFPrestacion.Location = New System.Drawing.Point(5, 349)
        Me.WinLabelFPrestacion.Multiline = True
        Me.WinLabelFPrestacion.Name = "WinLabelFPrestacion"
        Me.WinLabelFPrestacion.ReadOnly = True
        Me.WinLabelFPrestacion.ResourceKeyForTooltip = Nothing
        Me.WinLabelFPrestacion.Size = New System.Drawing.Size(150, 20)
        Me.WinLabelFPrestacion.TabIndex = 75
        Me.WinLabelFPrestacion.TabStop = False
        Me.WinLabelFPrestacion.Text = "F.  Presentación:"
        '
        'WinLabelFAprobacion
        '
        Me.WinLabelFAprobacion.AllowChangeColor = False
        Me.WinLabelFAprobacion.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelFAprobacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelFAprobacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelFAprobacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelFAprobacion.Location = New System.Drawing.Point(361, 349)
        Me.WinLabelFAprobacion.Multiline = True
        Me.WinLabelFAprobacion.Name = "WinLabelFAprobacion"
        Me.WinLabelFAprobacion.ReadOnly = True
        Me.WinLabelFAprobacion.ResourceKeyForTooltip = Nothing
        Me.WinLabelFAprobacion.Size = New System.Drawing.Size(110, 20)
        Me.WinLabelFAprobacion.TabIndex = 77
        Me.WinLabelFAprobacion.TabStop = False
        Me.WinLabelFAprobacion.Text = "F. Aprobación:"
        '
        'WinLabelCoordinadorSSObra
        '
        Me.WinLabelCoordinadorSSObra.AllowChangeColor = False
        Me.WinLabelCoordinadorSSObra.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelCoordinadorSSObra.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelCoordinadorSSObra.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelCoordinadorSSObra.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelCoordinadorSSObra.Location = New System.Drawing.Point(7, 196)
        Me.WinLabelCoordinadorSSObra.Multiline = True
        Me.WinLabelCoordinadorSSObra.Name = "WinLabelCoordinadorSSObra"
        Me.WinLabelCoordinadorSSObra.ReadOnly = True
        Me.WinLabelCoordinadorSSObra.ResourceKeyForTooltip = Nothing
        Me.WinLabelCoordinadorSSObra.Size = New System.Drawing.Size(150, 20)
        Me.WinLabelCoordinadorSSObra.TabIndex = 81
        Me.WinLabelCoordinadorSSObra.TabStop = False
        Me.WinLabelCoordinadorSSObra.Text = "Coordinador SS obra:"
        '
        'WinTextBoxCoordinadorSSObra
        '
        Me.WinTextBoxCoordinadorSSObra.AllowChangeColor = False
        Me.WinTextBoxCoordinadorSSObra.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxCoordinadorSSObra.DecimalNumber = 0.0R
        Me.WinTextBoxCoordinadorSSObra.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxCoordinadorSSObra.Location = New System.Drawing.Point(156, 196)
        Me.WinTextBoxCoordinadorSSObra.MaxLength = 250
        Me.WinTextBoxCoordinadorSSObra.Name = "WinTextBoxCoordinadorSSObra"
        Me.WinTextBoxCoordinadorSSObra.NumberOfDecimalDigits = 2
        Me.WinTextBoxCoordinadorSSObra.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxCoordinadorSSObra.Size = New System.Drawing.Size(547, 24)
        Me.WinTextBoxCoordinadorSSObra.StoreDecimalNumber = False
        Me.WinTextBoxCoordinadorSSObra.TabIndex = 82
        '
        'WinLabelAutoridadLR
        '
        Me.WinLabelAutoridadLR.AllowChangeColor = False
        Me.WinLabelAutoridadLR.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelAutoridadLR.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelAutoridadLR.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelAutoridadLR.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelAutoridadLR.Location = New System.Drawing.Point(3, 320)
        Me.WinLabelAutoridadLR.Multiline = True
        Me.WinLabelAutoridadLR.Name = "WinLabelAutoridadLR"
        Me.WinLabelAutoridadLR.ReadOnly = True
        Me.WinLabelAutoridadLR.ResourceKeyForTooltip = Nothing
        Me.WinLabelAutoridadLR.Size = New System.Drawing.Size(146, 20)
        Me.WinLabelAutoridadLR.TabIndex = 83
        Me.WinLabelAutoridadLR.TabStop = False
        Me.WinLabelAutoridadLR.Text = "Autoridad Lab. Rec.:"
        '
        'WinLabelDireccionF
        '
        Me.WinLabelDireccionF.AllowChangeColor = False
        Me.WinLabelDireccionF.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelDireccionF.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelDireccionF.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelDireccionF.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelDireccionF.Location = New System.Drawing.Point(5, 100)
        Me.WinLabelDireccionF.Multiline = True
        Me.WinLabelDireccionF.Name = "WinLabelDireccionF"
        Me.WinLabelDireccionF.ReadOnly = True
        Me.WinLabelDireccionF.ResourceKeyForTooltip = Nothing
        Me.WinLabelDireccionF.Size = New System.Drawing.Size(150, 20)
        Me.WinLabelDireccionF.TabIndex = 85
        Me.WinLabelDireccionF.TabStop = False
        Me.WinLabelDireccionF.Text = "Dirección de obra"
        '
        'WinTextBoxDireccionF
        '
        Me.WinTextBoxDireccionF.AllowChangeColor = False
        Me.WinTextBoxDireccionF.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxDireccionF.DecimalNumber = 0.0R
        Me.WinTextBoxDireccionF.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxDireccionF.Location = New System.Drawing.Point(156, 100)
        Me.WinTextBoxDireccionF.MaxLength = 250
        Me.WinTextBoxDireccionF.Name = "WinTextBoxDireccionF"
        Me.WinTextBoxDireccionF.NumberOfDecimalDigits = 2
        Me.WinTextBoxDireccionF.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxDireccionF.Size = New System.Drawing.Size(547, 24)
        Me.WinTextBoxDireccionF.StoreDecimalNumber = False
        Me.WinTextBoxDireccionF.TabIndex = 86
        '
        'WinLabelConstructor
        '
        Me.WinLabelConstructor.AllowChangeColor = False
        Me.WinLabelConstructor.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelConstructor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelConstructor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelConstructor.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelConstructor.Location = New System.Drawing.Point(8, 148)
        Me.WinLabelConstructor.Multiline = True
        Me.WinLabelConstructor.Name = "WinLabelConstructor"
        Me.WinLabelConstructor.ReadOnly = True
        Me.WinLabelConstructor.ResourceKeyForTooltip = Nothing
        Me.WinLabelConstructor.Size = New System.Drawing.Size(144, 20)
        Me.WinLabelConstructor.TabIndex = 87
        Me.WinLabelConstructor.TabStop = False
        Me.WinLabelConstructor.Text = "Constructor:"
        '
        'WinLabelExpediente
        '
        Me.WinLabelExpediente.AllowChangeColor = False
        Me.WinLabelExpediente.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelExpediente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelExpediente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelExpediente.Location = New System.Drawing.Point(433, 401)
        Me.WinLabelExpediente.Multiline = True
        Me.WinLabelExpediente.Name = "WinLabelExpediente"
        Me.WinLabelExpediente.ReadOnly = True
        Me.WinLabelExpediente.ResourceKeyForTooltip = Nothing
        Me.WinLabelExpediente.Size = New System.Drawing.Size(75, 20)
        Me.WinLabelExpediente.TabIndex = 95
        Me.WinLabelExpediente.TabStop = False
        Me.WinLabelExpediente.Text = "Expediente:"
        Me.WinLabelExpediente.Visible = False
        '
        'WinLabelExpedienteDato
        '
        Me.WinLabelExpedienteDato.AllowChangeColor = False
        Me.WinLabelExpedienteDato.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelExpedienteDato.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelExpedienteDato.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelExpedienteDato.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelExpedienteDato.Location = New System.Drawing.Point(514, 398)
        Me.WinLabelExpedienteDato.Multiline = True
        Me.WinLabelExpedienteDato.Name = "WinLabelExpedienteDato"
        Me.WinLabelExpedienteDato.ReadOnly = True
        Me.WinLabelExpedienteDato.ResourceKeyForTooltip = Nothing
        Me.WinLabelExpedienteDato.Size = New System.Drawing.Size(80, 20)
        Me.WinLabelExpedienteDato.TabIndex = 96
        Me.WinLabelExpedienteDato.TabStop = False
        Me.WinLabelExpedienteDato.Visible = False
        '
        'WinTextBoxConstructor
        '
        Me.WinTextBoxConstructor.AllowChangeColor = False
        Me.WinTextBoxConstructor.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxConstructor.DecimalNumber = 0.0R
        Me.WinTextBoxConstructor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxConstructor.Location = New System.Drawing.Point(156, 148)
        Me.WinTextBoxConstructor.MaxLength = 250
        Me.WinTextBoxConstructor.Name = "WinTextBoxConstructor"
        Me.WinTextBoxConstructor.NumberOfDecimalDigits = 2
        Me.WinTextBoxConstructor.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxConstructor.Size = New System.Drawing.Size(547, 24)
        Me.WinTextBoxConstructor.StoreDecimalNumber = False
        Me.WinTextBoxConstructor.TabIndex = 88
        '
        'WinLabelPropiedad
        '
        Me.WinLabelPropiedad.AllowChangeColor = False
        Me.WinLabelPropiedad.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelPropiedad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelPropiedad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelPropiedad.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelPropiedad.Location = New System.Drawing.Point(7, 124)
        Me.WinLabelPropiedad.Multiline = True
        Me.WinLabelPropiedad.Name = "WinLabelPropiedad"
        Me.WinLabelPropiedad.ReadOnly = True
        Me.WinLabelPropiedad.ResourceKeyForTooltip = Nothing
        Me.WinLabelPropiedad.Size = New System.Drawing.Size(140, 20)
        Me.WinLabelPropiedad.TabIndex = 89
        Me.WinLabelPropiedad.TabStop = False
        Me.WinLabelPropiedad.Text = "Promotor:"
        '
        'TextBoxPropietarios
        '
        Me.TextBoxPropietarios.AllowChangeColor = False
        Me.TextBoxPropietarios.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxPropietarios.DecimalNumber = 0.0R
        Me.TextBoxPropietarios.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxPropietarios.Location = New System.Drawing.Point(156, 124)
        Me.TextBoxPropietarios.MaxLength = 250
        Me.TextBoxPropietarios.Name = "TextBoxPropietarios"
        Me.TextBoxPropietarios.NumberOfDecimalDigits = 2
        Me.TextBoxPropietarios.ResourceKeyForTooltip = Nothing
        Me.TextBoxPropietarios.Size = New System.Drawing.Size(547, 24)
        Me.TextBoxPropietarios.StoreDecimalNumber = False
        Me.TextBoxPropietarios.TabIndex = 90
        '
        'WinDateTimePickerPresentacion
        '
        Me.WinDateTimePickerPresentacion.AllowChangeColor = False
        Me.WinDateTimePickerPresentacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerPresentacion.CurrentEditionMode = Gui.EditionModes.None
        Me.WinDateTimePickerPresentacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerPresentacion.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerPresentacion.Location = New System.Drawing.Point(156, 349)
        Me.WinDateTimePickerPresentacion.Name = "WinDateTimePickerPresentacion"
        Me.WinDateTimePickerPresentacion.ShowCheckBox = True
        Me.WinDateTimePickerPresentacion.Size = New System.Drawing.Size(110, 24)
        Me.WinDateTimePickerPresentacion.TabIndex = 76
        '
        'WinDateTimePickerAprobacion
        '
        Me.WinDateTimePickerAprobacion.AllowChangeColor = False
        Me.WinDateTimePickerAprobacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerAprobacion.CurrentEditionMode = Gui.EditionModes.None
        Me.WinDateTimePickerAprobacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerAprobacion.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerAprobacion.Location = New System.Drawing.Point(477, 349)
        Me.WinDateTimePickerAprobacion.Name = "WinDateTimePickerAprobacion"
        Me.WinDateTimePickerAprobacion.ShowCheckBox = True
        Me.WinDateTimePickerAprobacion.Size = New System.Drawing.Size(110, 24)
        Me.WinDateTimePickerAprobacion.TabIndex = 78
        '
        'LabelNumeroanual
        '
        Me.LabelNumeroanual.AllowChangeColor = False
        Me.LabelNumeroanual.BackColor = System.Drawing.SystemColors.Window
        Me.LabelNumeroanual.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelNumeroanual.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelNumeroanual.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelNumeroanual.Location = New System.Drawing.Point(156, 22)
        Me.LabelNumeroanual.Multiline = True
        Me.LabelNumeroanual.Name = "LabelNumeroanual"
        Me.LabelNumeroanual.ReadOnly = True
        Me.LabelNumeroanual.ResourceKeyForTooltip = Nothing
        Me.LabelNumeroanual.Size = New System.Drawing.Size(160, 20)
        Me.LabelNumeroanual.TabIndex = 91
        Me.LabelNumeroanual.TabStop = False
        Me.LabelNumeroanual.Text = "Libro Incidencias Nº anual"
        '
        'TextBoxNumero
        '
        Me.TextBoxNumero.AllowChangeColor = False
        Me.TextBoxNumero.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxNumero.DecimalNumber = 0.0R
        Me.TextBoxNumero.Enabled = False
        Me.TextBoxNumero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxNumero.Location = New System.Drawing.Point(72, 22)
        Me.TextBoxNumero.Name = "TextBoxNumero"
        Me.TextBoxNumero.NumberOfDecimalDigits = 2
        Me.TextBoxNumero.ResourceKeyForTooltip = Nothing
        Me.TextBoxNumero.Size = New System.Drawing.Size(70, 24)
        Me.TextBoxNumero.StoreDecimalNumber = False
        Me.TextBoxNumero.TabIndex = 92
        '
        'WinTextBoxColegio
        '
        Me.WinTextBoxColegio.AllowChangeColor = False
        Me.WinTextBoxColegio.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxColegio.DecimalNumber = 0.0R
        Me.WinTextBoxColegio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxColegio.Location = New System.Drawing.Point(156, 376)
        Me.WinTextBoxColegio.MaxLength = 250
        Me.WinTextBoxColegio.Name = "WinTextBoxColegio"
        Me.WinTextBoxColegio.NumberOfDecimalDigits = 2
        Me.WinTextBoxColegio.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxColegio.Size = New System.Drawing.Size(235, 24)
        Me.WinTextBoxColegio.StoreDecimalNumber = False
        Me.WinTextBoxColegio.TabIndex = 101
        '
        'LabelMotivoSolicitud
        '
        Me.LabelMotivoSolicitud.AllowChangeColor = False
        Me.LabelMotivoSolicitud.BackColor = System.Drawing.SystemColors.Window
        Me.LabelMotivoSolicitud.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelMotivoSolicitud.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelMotivoSolicitud.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelMotivoSolicitud.Location = New System.Drawing.Point(7, 49)
        Me.LabelMotivoSolicitud.Multiline = True
        Me.LabelMotivoSolicitud.Name = "LabelMotivoSolicitud"
        Me.LabelMotivoSolicitud.ReadOnly = True
        Me.LabelMotivoSolicitud.ResourceKeyForTooltip = Nothing
        Me.LabelMotivoSolicitud.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelMotivoSolicitud.Size = New System.Drawing.Size(137, 21)
        Me.LabelMotivoSolicitud.TabIndex = 103
        Me.LabelMotivoSolicitud.TabStop = False
        Me.LabelMotivoSolicitud.Text = "Motivo Solicitud:"
        '
        'txtMotivoSolicitud
        '
        Me.txtMotivoSolicitud.AllowChangeColor = False
        Me.txtMotivoSolicitud.CurrentEditionMode = Gui.EditionModes.None
        Me.txtMotivoSolicitud.DecimalNumber = 0.0R
        Me.txtMotivoSolicitud.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtMotivoSolicitud.Location = New System.Drawing.Point(156, 52)
        Me.txtMotivoSolicitud.MaxLength = 250
        Me.txtMotivoSolicitud.Multiline = True
        Me.txtMotivoSolicitud.Name = "txtMotivoSolicitud"
        Me.txtMotivoSolicitud.NumberOfDecimalDigits = 2
        Me.txtMotivoSolicitud.ResourceKeyForTooltip = Nothing
        Me.txtMotivoSolicitud.Size = New System.Drawing.Size(547, 24)
        Me.txtMotivoSolicitud.StoreDecimalNumber = False
        Me.txtMotivoSolicitud.TabIndex = 102
        '
        'labelProyectista
        '
        Me.labelProyectista.AllowChangeColor = False
        Me.labelProyectista.BackColor = System.Drawing.SystemColors.Window
        Me.labelProyectista.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelProyectista.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelProyectista.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelProyectista.Location = New System.Drawing.Point(8, 172)
        Me.labelProyectista.Multiline = True
        Me.labelProyectista.Name = "labelProyectista"
        Me.labelProyectista.ReadOnly = True
        Me.labelProyectista.ResourceKeyForTooltip = Nothing
        Me.labelProyectista.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labelProyectista.Size = New System.Drawing.Size(114, 21)
        Me.labelProyectista.TabIndex = 104
        Me.labelProyectista.TabStop = False
        Me.labelProyectista.Text = "Proyectista:"
        '
        'TextBoxProyectista
        '
        Me.TextBoxProyectista.AllowChangeColor = False
        Me.TextBoxProyectista.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextBoxProyectista.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxProyectista.DecimalNumber = 0.0R
        Me.TextBoxProyectista.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxProyectista.Location = New System.Drawing.Point(156, 172)
        Me.TextBoxProyectista.MaxLength = 250
        Me.TextBoxProyectista.Name = "TextBoxProyectista"
        Me.TextBoxProyectista.NumberOfDecimalDigits = 2
        Me.TextBoxProyectista.ResourceKeyForTooltip = Nothing
        Me.TextBoxProyectista.Size = New System.Drawing.Size(547, 24)
        Me.TextBoxProyectista.StoreDecimalNumber = False
        Me.TextBoxProyectista.TabIndex = 105
        '
        'LabelNumeroOrden
        '
        Me.LabelNumeroOrden.AllowChangeColor = False
        Me.LabelNumeroOrden.BackColor = System.Drawing.SystemColors.Window
        Me.LabelNumeroOrden.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelNumeroOrden.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelNumeroOrden.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelNumeroOrden.Location = New System.Drawing.Point(8, 22)
        Me.LabelNumeroOrden.Multiline = True
        Me.LabelNumeroOrden.Name = "LabelNumeroOrden"
        Me.LabelNumeroOrden.ReadOnly = True
        Me.LabelNumeroOrden.ResourceKeyForTooltip = Nothing
        Me.LabelNumeroOrden.Size = New System.Drawing.Size(58, 21)
        Me.LabelNumeroOrden.TabIndex = 106
        Me.LabelNumeroOrden.TabStop = False
        Me.LabelNumeroOrden.Text = "Libro Nº:"
        '
        'TextBoxNumeroAnual
        '
        Me.TextBoxNumeroAnual.AllowChangeColor = False
        Me.TextBoxNumeroAnual.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxNumeroAnual.DecimalNumber = 0.0R
        Me.TextBoxNumeroAnual.Enabled = False
        Me.TextBoxNumeroAnual.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxNumeroAnual.Location = New System.Drawing.Point(313, 22)
        Me.TextBoxNumeroAnual.Name = "TextBoxNumeroAnual"
        Me.TextBoxNumeroAnual.NumberOfDecimalDigits = 2
        Me.TextBoxNumeroAnual.ResourceKeyForTooltip = Nothing
        Me.TextBoxNumeroAnual.Size = New System.Drawing.Size(88, 24)
        Me.TextBoxNumeroAnual.StoreDecimalNumber = False
        Me.TextBoxNumeroAnual.TabIndex = 107
        '
        'LabelAparejador
        '
        Me.LabelAparejador.AllowChangeColor = False
        Me.LabelAparejador.BackColor = System.Drawing.SystemColors.Window
        Me.LabelAparejador.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelAparejador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelAparejador.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelAparejador.Location = New System.Drawing.Point(6, 76)
        Me.LabelAparejador.Multiline = True
        Me.LabelAparejador.Name = "LabelAparejador"
        Me.LabelAparejador.ReadOnly = True
        Me.LabelAparejador.ResourceKeyForTooltip = Nothing
        Me.LabelAparejador.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelAparejador.Size = New System.Drawing.Size(114, 21)
        Me.LabelAparejador.TabIndex = 109
        Me.LabelAparejador.TabStop = False
        Me.LabelAparejador.Text = "Director ejecución:"
        '
        'TextBoxDirectorEjecucion
        '
        Me.TextBoxDirectorEjecucion.AllowChangeColor = False
        Me.TextBoxDirectorEjecucion.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextBoxDirectorEjecucion.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxDirectorEjecucion.DecimalNumber = 0.0R
        Me.TextBoxDirectorEjecucion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxDirectorEjecucion.Location = New System.Drawing.Point(156, 76)
        Me.TextBoxDirectorEjecucion.MaxLength = 250
        Me.TextBoxDirectorEjecucion.Name = "TextBoxDirectorEjecucion"
        Me.TextBoxDirectorEjecucion.NumberOfDecimalDigits = 2
        Me.TextBoxDirectorEjecucion.ResourceKeyForTooltip = Nothing
        Me.TextBoxDirectorEjecucion.Size = New System.Drawing.Size(547, 24)
        Me.TextBoxDirectorEjecucion.StoreDecimalNumber = False
        Me.TextBoxDirectorEjecucion.TabIndex = 108
        '
        'WinTextBoxOficinaSP
        '
        Me.WinTextBoxOficinaSP.AllowChangeColor = False
        Me.WinTextBoxOficinaSP.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxOficinaSP.DecimalNumber = 0.0R
        Me.WinTextBoxOficinaSP.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxOficinaSP.Location = New System.Drawing.Point(156, 400)
        Me.WinTextBoxOficinaSP.MaxLength = 250
        Me.WinTextBoxOficinaSP.Name = "WinTextBoxOficinaSP"
        Me.WinTextBoxOficinaSP.NumberOfDecimalDigits = 2
        Me.WinTextBoxOficinaSP.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxOficinaSP.Size = New System.Drawing.Size(431, 24)
        Me.WinTextBoxOficinaSP.StoreDecimalNumber = False
        Me.WinTextBoxOficinaSP.TabIndex = 100
        '
        'WinTextBoxCoordinadorSSProyecto
        '
        Me.WinTextBoxCoordinadorSSProyecto.AllowChangeColor = False
        Me.WinTextBoxCoordinadorSSProyecto.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxCoordinadorSSProyecto.DecimalNumber = 0.0R
        Me.WinTextBoxCoordinadorSSProyecto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxCoordinadorSSProyecto.Location = New System.Drawing.Point(156, 220)
        Me.WinTextBoxCoordinadorSSProyecto.MaxLength = 250
        Me.WinTextBoxCoordinadorSSProyecto.Name = "WinTextBoxCoordinadorSSProyecto"
        Me.WinTextBoxCoordinadorSSProyecto.NumberOfDecimalDigits = 2
        Me.WinTextBoxCoordinadorSSProyecto.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxCoordinadorSSProyecto.Size = New System.Drawing.Size(547, 24)
        Me.WinTextBoxCoordinadorSSProyecto.StoreDecimalNumber = False
        Me.WinTextBoxCoordinadorSSProyecto.TabIndex = 110
        '
        'grpDatosLibro
        '
        Me.grpDatosLibro.AllowChangeColor = False
        Me.grpDatosLibro.Controls.Add(Me.TextBoxNumeroAnual)
        Me.grpDatosLibro.Controls.Add(Me.WinLabelFAprobacion)
        Me.grpDatosLibro.Controls.Add(Me.WinLabelAutorEssProyecto)
        Me.grpDatosLibro.Controls.Add(Me.WinTextBoxAutorSSproyecto)
        Me.grpDatosLibro.Controls.Add(Me.WinTextBoxDelegacion)
        Me.grpDatosLibro.Controls.Add(Me.WinLabelCoordinadorSSProyecto)
        Me.grpDatosLibro.Controls.Add(Me.WinTextBoxCoordinadorSSProyecto)
        Me.grpDatosLibro.Controls.Add(Me.WinTextBoxOficinaSP)
        Me.grpDatosLibro.Controls.Add(Me.TextBoxDirectorEjecucion)
        Me.grpDatosLibro.Controls.Add(Me.LabelAparejador)
        Me.grpDatosLibro.Controls.Add(Me.LabelNumeroOrden)
        Me.grpDatosLibro.Controls.Add(Me.TextBoxProyectista)
        Me.grpDatosLibro.Controls.Add(Me.labelProyectista)
        Me.grpDatosLibro.Controls.Add(Me.txtMotivoSolicitud)
        Me.grpDatosLibro.Controls.Add(Me.LabelMotivoSolicitud)
        Me.grpDatosLibro.Controls.Add(Me.WinTextBoxColegio)
        Me.grpDatosLibro.Controls.Add(Me.TextBoxNumero)
        Me.grpDatosLibro.Controls.Add(Me.LabelNumeroanual)
        Me.grpDatosLibro.Controls.Add(Me.WinDateTimePickerAprobacion)
        Me.grpDatosLibro.Controls.Add(Me.WinDateTimePickerPresentacion)
        Me.grpDatosLibro.Controls.Add(Me.WinLabelPropiedad)
        Me.grpDatosLibro.Controls.Add(Me.WinLabelExpedienteDato)
        Me.grpDatosLibro.Controls.Add(Me.WinLabelExpediente)
        Me.grpDatosLibro.Controls.Add(Me.WinLabelConstructor)
        Me.grpDatosLibro.Controls.Add(Me.WinTextBoxDireccionF)
        Me.grpDatosLibro.Controls.Add(Me.WinLabelDireccionF)
        Me.grpDatosLibro.Controls.Add(Me.WinLabelAutoridadLR)
        Me.grpDatosLibro.Controls.Add(Me.WinTextBoxConstructor)
        Me.grpDatosLibro.Controls.Add(Me.WinTextBoxCoordinadorSSObra)
        Me.grpDatosLibro.Controls.Add(Me.WinLabelCoordinadorSSObra)
        Me.grpDatosLibro.Controls.Add(Me.TextBoxPropietarios)
        Me.grpDatosLibro.Controls.Add(Me.WinLabelFPrestacion)
        Me.grpDatosLibro.Controls.Add(Me.WinTextBoxAutorPlanSeguridad)
        Me.grpDatosLibro.Controls.Add(Me.WinLabelAutorPlanSeguridad)
        Me.grpDatosLibro.Controls.Add(Me.cmbFormato)
        Me.grpDatosLibro.Controls.Add(Me.WinLabelColegio)
        Me.grpDatosLibro.Controls.Add(Me.LabelFormato)
        Me.grpDatosLibro.Controls.Add(Me.LabelEnlaceArchivo)
        Me.grpDatosLibro.Controls.Add(Me.picIconoPdf)
        Me.grpDatosLibro.Controls.Add(Me.WinLabelOficina)
        Me.grpDatosLibro.Controls.Add(Me.WinTextBoxAutoridaLR)
        Me.grpDatosLibro.enabled = True
        Me.grpDatosLibro.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpDatosLibro.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.grpDatosLibro.Location = New System.Drawing.Point(16, 195)
        Me.grpDatosLibro.Name = "grpDatosLibro"
        Me.grpDatosLibro.Size = New System.Drawing.Size(722, 307)
        Me.grpDatosLibro.TabIndex = 50
        Me.grpDatosLibro.TabStop = False
        Me.grpDatosLibro.text = "Datos libro"
        Me.grpDatosLibro.text = "Datos libro"
        Me.grpDatosLibro.UseLabelTitle = True
        '
        'WinLabelAutorEssProyecto
        '
        Me.WinLabelAutorEssProyecto.AllowChangeColor = False
        Me.WinLabelAutorEssProyecto.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelAutorEssProyecto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelAutorEssProyecto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelAutorEssProyecto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelAutorEssProyecto.Location = New System.Drawing.Point(8, 244)
        Me.WinLabelAutorEssProyecto.Multiline = True
        Me.WinLabelAutorEssProyecto.Name = "WinLabelAutorEssProyecto"
        Me.WinLabelAutorEssProyecto.ReadOnly = True
        Me.WinLabelAutorEssProyecto.ResourceKeyForTooltip = Nothing
        Me.WinLabelAutorEssProyecto.Size = New System.Drawing.Size(147, 20)
        Me.WinLabelAutorEssProyecto.TabIndex = 113
        Me.WinLabelAutorEssProyecto.TabStop = False
        Me.WinLabelAutorEssProyecto.Text = "Autor SS proy.:"
        '
        'WinTextBoxAutorSSproyecto
        '
        Me.WinTextBoxAutorSSproyecto.AllowChangeColor = False
        Me.WinTextBoxAutorSSproyecto.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxAutorSSproyecto.DecimalNumber = 0.0R
        Me.WinTextBoxAutorSSproyecto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxAutorSSproyecto.Location = New System.Drawing.Point(156, 244)
        Me.WinTextBoxAutorSSproyecto.MaxLength = 250
        Me.WinTextBoxAutorSSproyecto.Name = "WinTextBoxAutorSSproyecto"
        Me.WinTextBoxAutorSSproyecto.NumberOfDecimalDigits = 2
        Me.WinTextBoxAutorSSproyecto.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxAutorSSproyecto.Size = New System.Drawing.Size(547, 24)
        Me.WinTextBoxAutorSSproyecto.StoreDecimalNumber = False
        Me.WinTextBoxAutorSSproyecto.TabIndex = 112
        '
        'WinLabelCoordinadorSSProyecto
        '
        Me.WinLabelCoordinadorSSProyecto.AllowChangeColor = False
        Me.WinLabelCoordinadorSSProyecto.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelCoordinadorSSProyecto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelCoordinadorSSProyecto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelCoordinadorSSProyecto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelCoordinadorSSProyecto.Location = New System.Drawing.Point(6, 220)
        Me.WinLabelCoordinadorSSProyecto.Multiline = True
        Me.WinLabelCoordinadorSSProyecto.Name = "WinLabelCoordinadorSSProyecto"
        Me.WinLabelCoordinadorSSProyecto.ReadOnly = True
        Me.WinLabelCoordinadorSSProyecto.ResourceKeyForTooltip = Nothing
        Me.WinLabelCoordinadorSSProyecto.Size = New System.Drawing.Size(150, 20)
        Me.WinLabelCoordinadorSSProyecto.TabIndex = 111
        Me.WinLabelCoordinadorSSProyecto.TabStop = False
        Me.WinLabelCoordinadorSSProyecto.Text = "Coordinador SS proy.:"
        '
        'FormLibroDeIncidenciasNuevo
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(768, 802)
        Me.Controls.Add(Me.LabelNumeroLibrosGenerados)
        Me.Controls.Add(Me.labelAdvertencia)
        Me.Controls.Add(Me.grpDatosLibro)
        Me.Controls.Add(Me.grpDatosGestion)
        Me.Controls.Add(Me.GridLibros)
        Me.Controls.Add(Me.WinLabelSituacion)
        Me.Controls.Add(Me.WinLabelSituacionDato)
        Me.Controls.Add(Me.TextBoxTitulo)
        Me.Controls.Add(Me.WinButtonCancelar)
        Me.Controls.Add(Me.WinButtonGuardar)
        Me.Controls.Add(Me.LabelTitulo)
        Me.Name = "FormLibroDeIncidenciasNuevo"
        Me.Text = "FormLibroDeIncidencias"
        Me.Controls.SetChildIndex(Me.LabelTitulo, 0)
        Me.Controls.SetChildIndex(Me.WinButtonGuardar, 0)
        Me.Controls.SetChildIndex(Me.WinButtonCancelar, 0)
        Me.Controls.SetChildIndex(Me.TextBoxTitulo, 0)
        Me.Controls.SetChildIndex(Me.WinLabelSituacionDato, 0)
        Me.Controls.SetChildIndex(Me.WinLabelSituacion, 0)
        Me.Controls.SetChildIndex(Me.GridLibros, 0)
        Me.Controls.SetChildIndex(Me.grpDatosGestion, 0)
        Me.Controls.SetChildIndex(Me.grpDatosLibro, 0)
        Me.Controls.SetChildIndex(Me.labelAdvertencia, 0)
        Me.Controls.SetChildIndex(Me.LabelNumeroLibrosGenerados, 0)
        CType(Me.GridLibros, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDatosGestion.ResumeLayout(False)
        Me.grpDatosGestion.PerformLayout()
        CType(Me.picIconoPdf, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDatosLibro.ResumeLayout(False)
        Me.grpDatosLibro.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
