<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormLibroDeOrdenesNuevo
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

    Friend WithEvents WinButtonGuardar As Gui.Forms.WinButton
    Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents PrintPreviewDialogLOrdenes As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents LabelTitulo As Gui.Forms.WinLabel
    Friend WithEvents TextBoxTitulo As Gui.Forms.WinTextBox
    Friend WithEvents PrintPreviewDialogLibroOrdenes As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents WinLabelSituacionDato As Gui.Forms.WinLabel
    Friend WithEvents WinLabelSituacion As Gui.Forms.WinLabel
    Friend WithEvents checkBoxImpreso As Gui.Forms.WinCheckBox
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormLibroDeOrdenesNuevo))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.LabelTitulo = New Gui.Forms.WinLabel()
        Me.TextBoxTitulo = New Gui.Forms.WinTextBox()
        Me.WinButtonGuardar = New Gui.Forms.WinButton()
        Me.WinButtonCancelar = New Gui.Forms.WinButton()
        Me.PrintPreviewDialogLibroOrdenes = New System.Windows.Forms.PrintPreviewDialog()
        Me.WinLabelSituacionDato = New Gui.Forms.WinLabel()
        Me.WinLabelSituacion = New Gui.Forms.WinLabel()
        Me.checkBoxImpreso = New Gui.Forms.WinCheckBox()
        Me.GridLibros = New System.Windows.Forms.DataGridView()
        Me.grpDatosLibro = New Gui.Forms.WinGroupBox()
        Me.TextBoxNumero = New Gui.Forms.WinTextBox()
        Me.TextBoxProyectista = New Gui.Forms.WinTextBox()
        Me.labelProyectista = New Gui.Forms.WinLabel()
        Me.picIconoPdf = New Gui.Forms.WinPictureBox()
        Me.txtMotivoSolicitud = New Gui.Forms.WinTextBox()
        Me.LabelMotivoSolicitud = New Gui.Forms.WinLabel()
        Me.LabelEnlaceArchivo = New Gui.Forms.WinLinkLabel()
        Me.txtNumOrden = New Gui.Forms.WinTextBox()
        Me.LabelNumeroOrden = New Gui.Forms.WinLabel()
        Me.cmbFormato = New Gui.Forms.WinComboBox()
        Me.LabelFormato = New Gui.Forms.WinLabel()
        Me.DateTimePickerFFinalizacion = New Gui.Forms.WinDateTimePicker()
        Me.DateTimePickerFLicencia = New Gui.Forms.WinDateTimePicker()
        Me.LabelFFinalizacion = New Gui.Forms.WinLabel()
        Me.LabelFLicencia = New Gui.Forms.WinLabel()
        Me.TextBoxCoordinadorSS = New Gui.Forms.WinTextBox()
        Me.LabelCoordinadorSS = New Gui.Forms.WinLabel()
        Me.TextBoxPropietario = New Gui.Forms.WinTextBox()
        Me.DateTimePickerFInicio = New Gui.Forms.WinDateTimePicker()
        Me.DateTimePickerFExpedicion = New Gui.Forms.WinDateTimePicker()
        Me.LabelPropietario = New Gui.Forms.WinLabel()
        Me.TextBoxArquitecto = New Gui.Forms.WinTextBox()
        Me.LabelArquitecto = New Gui.Forms.WinLabel()
        Me.TextBoxConstructor = New Gui.Forms.WinTextBox()
        Me.LabelConstructor = New Gui.Forms.WinLabel()
        Me.TextBoxAparejador = New Gui.Forms.WinTextBox()
        Me.LabelAparejador = New Gui.Forms.WinLabel()
        Me.LabelNumero = New Gui.Forms.WinLabel()
        Me.LabelFInicio = New Gui.Forms.WinLabel()
        Me.LabelFExpedicion = New Gui.Forms.WinLabel()
        Me.grpDatosGestion = New Gui.Forms.WinGroupBox()
        Me.txtMotivoAnulacion = New Gui.Forms.WinTextBox()
        Me.labelMotivoAnulacion = New Gui.Forms.WinLabel()
        Me.cmbEstatus = New Gui.Forms.WinComboBox()
        Me.LabelEstatus = New Gui.Forms.WinLabel()
        Me.DateTimePickerFRecepcion = New Gui.Forms.WinDateTimePicker()
        Me.LabelFRecepcionTORTAFEN = New Gui.Forms.WinLabel()
        Me.LabelNumeroLibrosGenerados = New Gui.Forms.WinLabel()
        Me.labelAdvertencia = New Gui.Forms.WinLabel()
        Me.buttonTextoLOIxmevio = New Gui.Forms.WinButton()
        Me.TextBoxDatosCSACE = New Gui.Forms.WinTextBox()
        Me.buttonSolicitarLOCSCAE = New Gui.Forms.WinButton()
        CType(Me.GridLibros, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDatosLibro.SuspendLayout()
        CType(Me.picIconoPdf, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDatosGestion.SuspendLayout()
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
        Me.TextBoxTitulo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxTitulo.DecimalNumber = 0.0R
        Me.TextBoxTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxTitulo.Location = New System.Drawing.Point(88, 29)
        Me.TextBoxTitulo.MaxLength = 250
        Me.TextBoxTitulo.Name = "TextBoxTitulo"
        Me.TextBoxTitulo.NumberOfDecimalDigits = 2
        Me.TextBoxTitulo.ResourceKeyForTooltip = Nothing
        Me.TextBoxTitulo.Size = New System.Drawing.Size(624, 24)
        Me.TextBoxTitulo.StoreDecimalNumber = False
        Me.TextBoxTitulo.TabIndex = 52
        '
        'WinButtonGuardar
        '
        Me.WinButtonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonGuardar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinButtonGuardar.Location = New System.Drawing.Point(304, 595)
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
        Me.WinButtonCancelar.Location = New System.Drawing.Point(480, 595)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(136, 20)
        Me.WinButtonCancelar.TabIndex = 9
        Me.WinButtonCancelar.Text = "Cancelar"
        '
        'PrintPreviewDialogLibroOrdenes
        '
        Me.PrintPreviewDialogLibroOrdenes.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogLibroOrdenes.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogLibroOrdenes.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialogLibroOrdenes.Enabled = True
        Me.PrintPreviewDialogLibroOrdenes.Icon = CType(resources.GetObject("PrintPreviewDialogLibroOrdenes.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialogLibroOrdenes.Name = "PrintPreviewDialogLibroOrdenes"
        Me.PrintPreviewDialogLibroOrdenes.Visible = False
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
        Me.WinLabelSituacionDato.Size = New System.Drawing.Size(624, 42)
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
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GridLibros.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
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
        Me.GridLibros.Size = New System.Drawing.Size(696, 90)
        Me.GridLibros.TabIndex = 49
        '
        'grpDatosLibro
        '
        Me.grpDatosLibro.AllowChangeColor = False
        Me.grpDatosLibro.Controls.Add(Me.TextBoxNumero)
        Me.grpDatosLibro.Controls.Add(Me.TextBoxProyectista)
        Me.grpDatosLibro.Controls.Add(Me.labelProyectista)
        Me.grpDatosLibro.Controls.Add(Me.picIconoPdf)
        Me.grpDatosLibro.Controls.Add(Me.txtMotivoSolicitud)
        Me.grpDatosLibro.Controls.Add(Me.LabelMotivoSolicitud)
        Me.grpDatosLibro.Controls.Add(Me.LabelEnlaceArchivo)
        Me.grpDatosLibro.Controls.Add(Me.txtNumOrden)
        Me.grpDatosLibro.Controls.Add(Me.LabelNumeroOrden)
        Me.grpDatosLibro.Controls.Add(Me.cmbFormato)
        Me.grpDatosLibro.Controls.Add(Me.LabelFormato)
        Me.grpDatosLibro.Controls.Add(Me.DateTimePickerFFinalizacion)
        Me.grpDatosLibro.Controls.Add(Me.DateTimePickerFLicencia)
        Me.grpDatosLibro.Controls.Add(Me.LabelFFinalizacion)
        Me.grpDatosLibro.Controls.Add(Me.LabelFLicencia)
        Me.grpDatosLibro.Controls.Add(Me.TextBoxCoordinadorSS)
        Me.grpDatosLibro.Controls.Add(Me.LabelCoordinadorSS)
        Me.grpDatosLibro.Controls.Add(Me.TextBoxPropietario)
        Me.grpDatosLibro.Controls.Add(Me.DateTimePickerFInicio)
        Me.grpDatosLibro.Controls.Add(Me.DateTimePickerFExpedicion)
        Me.grpDatosLibro.Controls.Add(Me.LabelPropietario)
        Me.grpDatosLibro.Controls.Add(Me.TextBoxArquitecto)
        Me.grpDatosLibro.Controls.Add(Me.LabelArquitecto)
        Me.grpDatosLibro.Controls.Add(Me.TextBoxConstructor)
        Me.grpDatosLibro.Controls.Add(Me.LabelConstructor)
        Me.grpDatosLibro.Controls.Add(Me.TextBoxAparejador)
        Me.grpDatosLibro.Controls.Add(Me.LabelAparejador)
        Me.grpDatosLibro.Controls.Add(Me.LabelNumero)
        Me.grpDatosLibro.Controls.Add(Me.LabelFInicio)
        Me.grpDatosLibro.Controls.Add(Me.LabelFExpedicion)
        Me.grpDatosLibro.enabled = True
        Me.grpDatosLibro.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpDatosLibro.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.grpDatosLibro.Location = New System.Drawing.Point(16, 195)
        Me.grpDatosLibro.Name = "grpDatosLibro"
        Me.grpDatosLibro.Size = New System.Drawing.Size(696, 316)
        Me.grpDatosLibro.TabIndex = 50
        Me.grpDatosLibro.TabStop = False
        Me.grpDatosLibro.text = "Datos libro"
        Me.grpDatosLibro.text = "Datos libro"
        Me.grpDatosLibro.UseLabelTitle = True
        '
        'TextBoxNumero
        '
        Me.TextBoxNumero.AllowChangeColor = False
        Me.TextBoxNumero.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxNumero.DecimalNumber = 0.0R
        Me.TextBoxNumero.Enabled = False
        Me.TextBoxNumero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxNumero.Location = New System.Drawing.Point(478, 17)
        Me.TextBoxNumero.Name = "TextBoxNumero"
        Me.TextBoxNumero.NumberOfDecimalDigits = 2
        Me.TextBoxNumero.ResourceKeyForTooltip = Nothing
        Me.TextBoxNumero.Size = New System.Drawing.Size(56, 24)
        Me.TextBoxNumero.StoreDecimalNumber = False
        Me.TextBoxNumero.TabIndex = 50
        '
        'TextBoxProyectista
        '
        Me.TextBoxProyectista.AllowChangeColor = False
        Me.TextBoxProyectista.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextBoxProyectista.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxProyectista.DecimalNumber = 0.0R
        Me.TextBoxProyectista.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxProyectista.Location = New System.Drawing.Point(126, 233)
        Me.TextBoxProyectista.MaxLength = 250
        Me.TextBoxProyectista.Name = "TextBoxProyectista"
        Me.TextBoxProyectista.NumberOfDecimalDigits = 2
        Me.TextBoxProyectista.ResourceKeyForTooltip = Nothing
        Me.TextBoxProyectista.Size = New System.Drawing.Size(564, 24)
        Me.TextBoxProyectista.StoreDecimalNumber = False
        Me.TextBoxProyectista.TabIndex = 76
        '
        'labelProyectista
        '
        Me.labelProyectista.AllowChangeColor = False
        Me.labelProyectista.BackColor = System.Drawing.SystemColors.Window
        Me.labelProyectista.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelProyectista.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelProyectista.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelProyectista.Location = New System.Drawing.Point(6, 233)
        Me.labelProyectista.Multiline = True
        Me.labelProyectista.Name = "labelProyectista"
        Me.labelProyectista.ReadOnly = True
        Me.labelProyectista.ResourceKeyForTooltip = Nothing
        Me.labelProyectista.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labelProyectista.Size = New System.Drawing.Size(114, 21)
        Me.labelProyectista.TabIndex = 75
        Me.labelProyectista.TabStop = False
        Me.labelProyectista.Text = "Proyectista:"
        '
        'picIconoPdf
        '
        Me.picIconoPdf.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picIconoPdf.Location = New System.Drawing.Point(8, 281)
        Me.picIconoPdf.Name = "picIconoPdf"
        Me.picIconoPdf.ResourceKeyForTooltip = Nothing
        Me.picIconoPdf.Size = New System.Drawing.Size(24, 24)
        Me.picIconoPdf.TabIndex = 74
        Me.picIconoPdf.TabStop = False
        '
        'txtMotivoSolicitud
        '
        Me.txtMotivoSolicitud.AllowChangeColor = False
        Me.txtMotivoSolicitud.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtMotivoSolicitud.DecimalNumber = 0.0R
        Me.txtMotivoSolicitud.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtMotivoSolicitud.Location = New System.Drawing.Point(126, 65)
        Me.txtMotivoSolicitud.MaxLength = 250
        Me.txtMotivoSolicitud.Multiline = True
        Me.txtMotivoSolicitud.Name = "txtMotivoSolicitud"
        Me.txtMotivoSolicitud.NumberOfDecimalDigits = 2
        Me.txtMotivoSolicitud.ResourceKeyForTooltip = Nothing
        Me.txtMotivoSolicitud.Size = New System.Drawing.Size(564, 24)
        Me.txtMotivoSolicitud.StoreDecimalNumber = False
        Me.txtMotivoSolicitud.TabIndex = 2
        '
        'LabelMotivoSolicitud
        '
        Me.LabelMotivoSolicitud.AllowChangeColor = False
        Me.LabelMotivoSolicitud.BackColor = System.Drawing.SystemColors.Window
        Me.LabelMotivoSolicitud.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelMotivoSolicitud.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelMotivoSolicitud.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelMotivoSolicitud.Location = New System.Drawing.Point(6, 65)
        Me.LabelMotivoSolicitud.Multiline = True
        Me.LabelMotivoSolicitud.Name = "LabelMotivoSolicitud"
        Me.LabelMotivoSolicitud.ReadOnly = True
        Me.LabelMotivoSolicitud.ResourceKeyForTooltip = Nothing
        Me.LabelMotivoSolicitud.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelMotivoSolicitud.Size = New System.Drawing.Size(114, 21)
        Me.LabelMotivoSolicitud.TabIndex = 57
        Me.LabelMotivoSolicitud.TabStop = False
        Me.LabelMotivoSolicitud.Text = "Motivo Solicitud:"
        '
        'LabelEnlaceArchivo
        '
        Me.LabelEnlaceArchivo.AutoSize = True
        Me.LabelEnlaceArchivo.Font = New System.Drawing.Font("Tahoma", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelEnlaceArchivo.IsBlinking = False
        Me.LabelEnlaceArchivo.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LabelEnlaceArchivo.Location = New System.Drawing.Point(39, 285)
        Me.LabelEnlaceArchivo.Name = "LabelEnlaceArchivo"
        Me.LabelEnlaceArchivo.ResourceKeyForTooltip = Nothing
        Me.LabelEnlaceArchivo.Size = New System.Drawing.Size(83, 16)
        Me.LabelEnlaceArchivo.TabIndex = 73
        Me.LabelEnlaceArchivo.TabStop = True
        Me.LabelEnlaceArchivo.Text = "Ver archivo"
        '
        'txtNumOrden
        '
        Me.txtNumOrden.AllowChangeColor = False
        Me.txtNumOrden.CurrentEditionMode = Gui.EditionModes.None
        Me.txtNumOrden.DecimalNumber = 0.0R
        Me.txtNumOrden.Enabled = False
        Me.txtNumOrden.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtNumOrden.Location = New System.Drawing.Point(126, 17)
        Me.txtNumOrden.Name = "txtNumOrden"
        Me.txtNumOrden.NumberOfDecimalDigits = 2
        Me.txtNumOrden.ResourceKeyForTooltip = Nothing
        Me.txtNumOrden.Size = New System.Drawing.Size(56, 24)
        Me.txtNumOrden.StoreDecimalNumber = False
        Me.txtNumOrden.TabIndex = 72
        '
        'LabelNumeroOrden
        '
        Me.LabelNumeroOrden.AllowChangeColor = False
        Me.LabelNumeroOrden.BackColor = System.Drawing.SystemColors.Window
        Me.LabelNumeroOrden.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelNumeroOrden.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelNumeroOrden.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelNumeroOrden.Location = New System.Drawing.Point(6, 17)
        Me.LabelNumeroOrden.Multiline = True
        Me.LabelNumeroOrden.Name = "LabelNumeroOrden"
        Me.LabelNumeroOrden.ReadOnly = True
        Me.LabelNumeroOrden.ResourceKeyForTooltip = Nothing
        Me.LabelNumeroOrden.Size = New System.Drawing.Size(94, 21)
        Me.LabelNumeroOrden.TabIndex = 71
        Me.LabelNumeroOrden.TabStop = False
        Me.LabelNumeroOrden.Text = "Libro Nº:"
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
        Me.cmbFormato.Location = New System.Drawing.Point(126, 41)
        Me.cmbFormato.Name = "cmbFormato"
        Me.cmbFormato.ResourceKeyForTooltip = Nothing
        Me.cmbFormato.Size = New System.Drawing.Size(112, 24)
        Me.cmbFormato.TabIndex = 1
        Me.cmbFormato.TextoPrimerElemento = ""
        Me.cmbFormato.ValueMember = Nothing
        '
        'LabelFormato
        '
        Me.LabelFormato.AllowChangeColor = False
        Me.LabelFormato.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFormato.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFormato.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFormato.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFormato.Location = New System.Drawing.Point(6, 41)
        Me.LabelFormato.Multiline = True
        Me.LabelFormato.Name = "LabelFormato"
        Me.LabelFormato.ReadOnly = True
        Me.LabelFormato.ResourceKeyForTooltip = Nothing
        Me.LabelFormato.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelFormato.Size = New System.Drawing.Size(116, 21)
        Me.LabelFormato.TabIndex = 69
        Me.LabelFormato.TabStop = False
        Me.LabelFormato.Text = "Formato:"
        '
        'DateTimePickerFFinalizacion
        '
        Me.DateTimePickerFFinalizacion.AllowChangeColor = False
        Me.DateTimePickerFFinalizacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.DateTimePickerFFinalizacion.CurrentEditionMode = Gui.EditionModes.None
        Me.DateTimePickerFFinalizacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.DateTimePickerFFinalizacion.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePickerFFinalizacion.Location = New System.Drawing.Point(478, 89)
        Me.DateTimePickerFFinalizacion.Name = "DateTimePickerFFinalizacion"
        Me.DateTimePickerFFinalizacion.ShowCheckBox = True
        Me.DateTimePickerFFinalizacion.Size = New System.Drawing.Size(112, 24)
        Me.DateTimePickerFFinalizacion.TabIndex = 68
        '
        'DateTimePickerFLicencia
        '
        Me.DateTimePickerFLicencia.AllowChangeColor = False
        Me.DateTimePickerFLicencia.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.DateTimePickerFLicencia.CurrentEditionMode = Gui.EditionModes.None
        Me.DateTimePickerFLicencia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.DateTimePickerFLicencia.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePickerFLicencia.Location = New System.Drawing.Point(478, 113)
        Me.DateTimePickerFLicencia.Name = "DateTimePickerFLicencia"
        Me.DateTimePickerFLicencia.ShowCheckBox = True
        Me.DateTimePickerFLicencia.Size = New System.Drawing.Size(112, 24)
        Me.DateTimePickerFLicencia.TabIndex = 66
        '
        'LabelFFinalizacion
        '
        Me.LabelFFinalizacion.AllowChangeColor = False
        Me.LabelFFinalizacion.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFFinalizacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFFinalizacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFFinalizacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFFinalizacion.Location = New System.Drawing.Point(358, 89)
        Me.LabelFFinalizacion.Multiline = True
        Me.LabelFFinalizacion.Name = "LabelFFinalizacion"
        Me.LabelFFinalizacion.ReadOnly = True
        Me.LabelFFinalizacion.ResourceKeyForTooltip = Nothing
        Me.LabelFFinalizacion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelFFinalizacion.Size = New System.Drawing.Size(116, 21)
        Me.LabelFFinalizacion.TabIndex = 67
        Me.LabelFFinalizacion.TabStop = False
        Me.LabelFFinalizacion.Text = "Fecha Finalización"
        '
        'LabelFLicencia
        '
        Me.LabelFLicencia.AllowChangeColor = False
        Me.LabelFLicencia.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFLicencia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFLicencia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFLicencia.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFLicencia.Location = New System.Drawing.Point(358, 113)
        Me.LabelFLicencia.Multiline = True
        Me.LabelFLicencia.Name = "LabelFLicencia"
        Me.LabelFLicencia.ReadOnly = True
        Me.LabelFLicencia.ResourceKeyForTooltip = Nothing
        Me.LabelFLicencia.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelFLicencia.Size = New System.Drawing.Size(116, 21)
        Me.LabelFLicencia.TabIndex = 65
        Me.LabelFLicencia.TabStop = False
        Me.LabelFLicencia.Text = "Fecha Licencia:"
        '
        'TextBoxCoordinadorSS
        '
        Me.TextBoxCoordinadorSS.AllowChangeColor = False
        Me.TextBoxCoordinadorSS.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextBoxCoordinadorSS.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxCoordinadorSS.DecimalNumber = 0.0R
        Me.TextBoxCoordinadorSS.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxCoordinadorSS.Location = New System.Drawing.Point(126, 257)
        Me.TextBoxCoordinadorSS.MaxLength = 250
        Me.TextBoxCoordinadorSS.Name = "TextBoxCoordinadorSS"
        Me.TextBoxCoordinadorSS.NumberOfDecimalDigits = 2
        Me.TextBoxCoordinadorSS.ResourceKeyForTooltip = Nothing
        Me.TextBoxCoordinadorSS.Size = New System.Drawing.Size(564, 24)
        Me.TextBoxCoordinadorSS.StoreDecimalNumber = False
        Me.TextBoxCoordinadorSS.TabIndex = 64
        '
        'LabelCoordinadorSS
        '
        Me.LabelCoordinadorSS.AllowChangeColor = False
        Me.LabelCoordinadorSS.BackColor = System.Drawing.SystemColors.Window
        Me.LabelCoordinadorSS.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelCoordinadorSS.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelCoordinadorSS.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelCoordinadorSS.Location = New System.Drawing.Point(6, 257)
        Me.LabelCoordinadorSS.Multiline = True
        Me.LabelCoordinadorSS.Name = "LabelCoordinadorSS"
        Me.LabelCoordinadorSS.ReadOnly = True
        Me.LabelCoordinadorSS.ResourceKeyForTooltip = Nothing
        Me.LabelCoordinadorSS.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelCoordinadorSS.Size = New System.Drawing.Size(114, 21)
        Me.LabelCoordinadorSS.TabIndex = 63
        Me.LabelCoordinadorSS.TabStop = False
        Me.LabelCoordinadorSS.Text = "Coordinador SS:"
        '
        'TextBoxPropietario
        '
        Me.TextBoxPropietario.AllowChangeColor = False
        Me.TextBoxPropietario.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextBoxPropietario.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxPropietario.DecimalNumber = 0.0R
        Me.TextBoxPropietario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxPropietario.Location = New System.Drawing.Point(126, 209)
        Me.TextBoxPropietario.MaxLength = 250
        Me.TextBoxPropietario.Name = "TextBoxPropietario"
        Me.TextBoxPropietario.NumberOfDecimalDigits = 2
        Me.TextBoxPropietario.ResourceKeyForTooltip = Nothing
        Me.TextBoxPropietario.Size = New System.Drawing.Size(564, 24)
        Me.TextBoxPropietario.StoreDecimalNumber = False
        Me.TextBoxPropietario.TabIndex = 7
        '
        'DateTimePickerFInicio
        '
        Me.DateTimePickerFInicio.AllowChangeColor = False
        Me.DateTimePickerFInicio.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.DateTimePickerFInicio.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.DateTimePickerFInicio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.DateTimePickerFInicio.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePickerFInicio.Location = New System.Drawing.Point(126, 113)
        Me.DateTimePickerFInicio.Name = "DateTimePickerFInicio"
        Me.DateTimePickerFInicio.ShowCheckBox = True
        Me.DateTimePickerFInicio.Size = New System.Drawing.Size(112, 24)
        Me.DateTimePickerFInicio.TabIndex = 3
        '
        'DateTimePickerFExpedicion
        '
        Me.DateTimePickerFExpedicion.AllowChangeColor = False
        Me.DateTimePickerFExpedicion.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.DateTimePickerFExpedicion.CurrentEditionMode = Gui.EditionModes.None
        Me.DateTimePickerFExpedicion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.DateTimePickerFExpedicion.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePickerFExpedicion.Location = New System.Drawing.Point(126, 89)
        Me.DateTimePickerFExpedicion.Name = "DateTimePickerFExpedicion"
        Me.DateTimePickerFExpedicion.ShowCheckBox = True
        Me.DateTimePickerFExpedicion.Size = New System.Drawing.Size(112, 24)
        Me.DateTimePickerFExpedicion.TabIndex = 52
        '
        'LabelPropietario
        '
        Me.LabelPropietario.AllowChangeColor = False
        Me.LabelPropietario.BackColor = System.Drawing.SystemColors.Window
        Me.LabelPropietario.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelPropietario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelPropietario.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelPropietario.Location = New System.Drawing.Point(6, 209)
        Me.LabelPropietario.Multiline = True
        Me.LabelPropietario.Name = "LabelPropietario"
        Me.LabelPropietario.ReadOnly = True
        Me.LabelPropietario.ResourceKeyForTooltip = Nothing
        Me.LabelPropietario.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelPropietario.Size = New System.Drawing.Size(80, 21)
        Me.LabelPropietario.TabIndex = 61
        Me.LabelPropietario.TabStop = False
        Me.LabelPropietario.Text = "Promotor:"
        '
        'TextBoxArquitecto
        '
        Me.TextBoxArquitecto.AllowChangeColor = False
        Me.TextBoxArquitecto.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextBoxArquitecto.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxArquitecto.DecimalNumber = 0.0R
        Me.TextBoxArquitecto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxArquitecto.Location = New System.Drawing.Point(126, 185)
        Me.TextBoxArquitecto.MaxLength = 250
        Me.TextBoxArquitecto.Name = "TextBoxArquitecto"
        Me.TextBoxArquitecto.NumberOfDecimalDigits = 2
        Me.TextBoxArquitecto.ResourceKeyForTooltip = Nothing
        Me.TextBoxArquitecto.Size = New System.Drawing.Size(564, 24)
        Me.TextBoxArquitecto.StoreDecimalNumber = False
        Me.TextBoxArquitecto.TabIndex = 6
        '
        'LabelArquitecto
        '
        Me.LabelArquitecto.AllowChangeColor = False
        Me.LabelArquitecto.BackColor = System.Drawing.SystemColors.Window
        Me.LabelArquitecto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelArquitecto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelArquitecto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelArquitecto.Location = New System.Drawing.Point(6, 185)
        Me.LabelArquitecto.Multiline = True
        Me.LabelArquitecto.Name = "LabelArquitecto"
        Me.LabelArquitecto.ReadOnly = True
        Me.LabelArquitecto.ResourceKeyForTooltip = Nothing
        Me.LabelArquitecto.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelArquitecto.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.LabelArquitecto.Size = New System.Drawing.Size(101, 21)
        Me.LabelArquitecto.TabIndex = 59
        Me.LabelArquitecto.TabStop = False
        Me.LabelArquitecto.Text = "Director obra:"
        '
        'TextBoxConstructor
        '
        Me.TextBoxConstructor.AllowChangeColor = False
        Me.TextBoxConstructor.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextBoxConstructor.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxConstructor.DecimalNumber = 0.0R
        Me.TextBoxConstructor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxConstructor.Location = New System.Drawing.Point(126, 161)
        Me.TextBoxConstructor.MaxLength = 250
        Me.TextBoxConstructor.Name = "TextBoxConstructor"
        Me.TextBoxConstructor.NumberOfDecimalDigits = 2
        Me.TextBoxConstructor.ResourceKeyForTooltip = Nothing
        Me.TextBoxConstructor.Size = New System.Drawing.Size(564, 24)
        Me.TextBoxConstructor.StoreDecimalNumber = False
        Me.TextBoxConstructor.TabIndex = 5
        '
        'LabelConstructor
        '
        Me.LabelConstructor.AllowChangeColor = False
        Me.LabelConstructor.BackColor = System.Drawing.SystemColors.Window
        Me.LabelConstructor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelConstructor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelConstructor.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelConstructor.Location = New System.Drawing.Point(6, 161)
        Me.LabelConstructor.Multiline = True
        Me.LabelConstructor.Name = "LabelConstructor"
        Me.LabelConstructor.ReadOnly = True
        Me.LabelConstructor.ResourceKeyForTooltip = Nothing
        Me.LabelConstructor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelConstructor.Size = New System.Drawing.Size(114, 21)
        Me.LabelConstructor.TabIndex = 57
        Me.LabelConstructor.TabStop = False
        Me.LabelConstructor.Text = "Constructor:"
        '
        'TextBoxAparejador
        '
        Me.TextBoxAparejador.AllowChangeColor = False
        Me.TextBoxAparejador.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextBoxAparejador.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxAparejador.DecimalNumber = 0.0R
        Me.TextBoxAparejador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxAparejador.Location = New System.Drawing.Point(126, 137)
        Me.TextBoxAparejador.MaxLength = 250
        Me.TextBoxAparejador.Name = "TextBoxAparejador"
        Me.TextBoxAparejador.NumberOfDecimalDigits = 2
        Me.TextBoxAparejador.ResourceKeyForTooltip = Nothing
        Me.TextBoxAparejador.Size = New System.Drawing.Size(564, 24)
        Me.TextBoxAparejador.StoreDecimalNumber = False
        Me.TextBoxAparejador.TabIndex = 4
        '
        'LabelAparejador
        '
        Me.LabelAparejador.AllowChangeColor = False
        Me.LabelAparejador.BackColor = System.Drawing.SystemColors.Window
        Me.LabelAparejador.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelAparejador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelAparejador.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelAparejador.Location = New System.Drawing.Point(6, 137)
        Me.LabelAparejador.Multiline = True
        Me.LabelAparejador.Name = "LabelAparejador"
        Me.LabelAparejador.ReadOnly = True
        Me.LabelAparejador.ResourceKeyForTooltip = Nothing
        Me.LabelAparejador.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelAparejador.Size = New System.Drawing.Size(114, 21)
        Me.LabelAparejador.TabIndex = 55
        Me.LabelAparejador.TabStop = False
        Me.LabelAparejador.Text = "Director ejecución:"
        '
        'LabelNumero
        '
        Me.LabelNumero.AllowChangeColor = False
        Me.LabelNumero.BackColor = System.Drawing.SystemColors.Window
        Me.LabelNumero.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelNumero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelNumero.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelNumero.Location = New System.Drawing.Point(258, 17)
        Me.LabelNumero.Multiline = True
        Me.LabelNumero.Name = "LabelNumero"
        Me.LabelNumero.ReadOnly = True
        Me.LabelNumero.ResourceKeyForTooltip = Nothing
        Me.LabelNumero.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.LabelNumero.Size = New System.Drawing.Size(214, 21)
        Me.LabelNumero.TabIndex = 49
        Me.LabelNumero.TabStop = False
        Me.LabelNumero.Text = "Libro Orden y Asistencias Nº anual:"
        '
        'LabelFInicio
        '
        Me.LabelFInicio.AllowChangeColor = False
        Me.LabelFInicio.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFInicio.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFInicio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFInicio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFInicio.Location = New System.Drawing.Point(6, 113)
        Me.LabelFInicio.Multiline = True
        Me.LabelFInicio.Name = "LabelFInicio"
        Me.LabelFInicio.ReadOnly = True
        Me.LabelFInicio.ResourceKeyForTooltip = Nothing
        Me.LabelFInicio.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelFInicio.Size = New System.Drawing.Size(112, 21)
        Me.LabelFInicio.TabIndex = 53
        Me.LabelFInicio.TabStop = False
        Me.LabelFInicio.Text = "Fecha Inicio Obra:"
        '
        'LabelFExpedicion
        '
        Me.LabelFExpedicion.AllowChangeColor = False
        Me.LabelFExpedicion.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFExpedicion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFExpedicion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFExpedicion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFExpedicion.Location = New System.Drawing.Point(6, 89)
        Me.LabelFExpedicion.Multiline = True
        Me.LabelFExpedicion.Name = "LabelFExpedicion"
        Me.LabelFExpedicion.ReadOnly = True
        Me.LabelFExpedicion.ResourceKeyForTooltip = Nothing
        Me.LabelFExpedicion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelFExpedicion.Size = New System.Drawing.Size(116, 21)
        Me.LabelFExpedicion.TabIndex = 51
        Me.LabelFExpedicion.TabStop = False
        Me.LabelFExpedicion.Text = "Fecha Expedición:"
        '
        'grpDatosGestion
        '
        Me.grpDatosGestion.AllowChangeColor = False
        Me.grpDatosGestion.Controls.Add(Me.txtMotivoAnulacion)
        Me.grpDatosGestion.Controls.Add(Me.labelMotivoAnulacion)
        Me.grpDatosGestion.Controls.Add(Me.cmbEstatus)
        Me.grpDatosGestion.Controls.Add(Me.LabelEstatus)
        Me.grpDatosGestion.Controls.Add(Me.DateTimePickerFRecepcion)
        Me.grpDatosGestion.Controls.Add(Me.LabelFRecepcionTORTAFEN)
        Me.grpDatosGestion.Controls.Add(Me.checkBoxImpreso)
        Me.grpDatosGestion.enabled = True
        Me.grpDatosGestion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpDatosGestion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.grpDatosGestion.Location = New System.Drawing.Point(16, 513)
        Me.grpDatosGestion.Name = "grpDatosGestion"
        Me.grpDatosGestion.Size = New System.Drawing.Size(696, 76)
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
        Me.txtMotivoAnulacion.Size = New System.Drawing.Size(564, 24)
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
        'DateTimePickerFRecepcion
        '
        Me.DateTimePickerFRecepcion.AllowChangeColor = False
        Me.DateTimePickerFRecepcion.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.DateTimePickerFRecepcion.CurrentEditionMode = Gui.EditionModes.None
        Me.DateTimePickerFRecepcion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.DateTimePickerFRecepcion.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePickerFRecepcion.Location = New System.Drawing.Point(396, 21)
        Me.DateTimePickerFRecepcion.Name = "DateTimePickerFRecepcion"
        Me.DateTimePickerFRecepcion.ShowCheckBox = True
        Me.DateTimePickerFRecepcion.Size = New System.Drawing.Size(112, 24)
        Me.DateTimePickerFRecepcion.TabIndex = 10
        '
        'LabelFRecepcionTORTAFEN
        '
        Me.LabelFRecepcionTORTAFEN.AllowChangeColor = False
        Me.LabelFRecepcionTORTAFEN.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFRecepcionTORTAFEN.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFRecepcionTORTAFEN.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFRecepcionTORTAFEN.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFRecepcionTORTAFEN.Location = New System.Drawing.Point(286, 21)
        Me.LabelFRecepcionTORTAFEN.Multiline = True
        Me.LabelFRecepcionTORTAFEN.Name = "LabelFRecepcionTORTAFEN"
        Me.LabelFRecepcionTORTAFEN.ReadOnly = True
        Me.LabelFRecepcionTORTAFEN.ResourceKeyForTooltip = Nothing
        Me.LabelFRecepcionTORTAFEN.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelFRecepcionTORTAFEN.Size = New System.Drawing.Size(114, 21)
        Me.LabelFRecepcionTORTAFEN.TabIndex = 53
        Me.LabelFRecepcionTORTAFEN.TabStop = False
        Me.LabelFRecepcionTORTAFEN.Text = "Fecha Recepción:"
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
        Me.labelAdvertencia.Location = New System.Drawing.Point(16, 623)
        Me.labelAdvertencia.Multiline = True
        Me.labelAdvertencia.Name = "labelAdvertencia"
        Me.labelAdvertencia.ReadOnly = True
        Me.labelAdvertencia.ResourceKeyForTooltip = Nothing
        Me.labelAdvertencia.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labelAdvertencia.Size = New System.Drawing.Size(600, 21)
        Me.labelAdvertencia.TabIndex = 58
        Me.labelAdvertencia.TabStop = False
        Me.labelAdvertencia.Text = "Introduzca los nombres de los agentes separados por el caracter | (Alt Gr + 1)"
        '
        'buttonTextoLOIxmevio
        '
        Me.buttonTextoLOIxmevio.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonTextoLOIxmevio.Location = New System.Drawing.Point(16, 595)
        Me.buttonTextoLOIxmevio.Name = "buttonTextoLOIxmevio"
        Me.buttonTextoLOIxmevio.ResourceKeyForBgImage = Nothing
        Me.buttonTextoLOIxmevio.ResourceKeyForTooltip = Nothing
        Me.buttonTextoLOIxmevio.Size = New System.Drawing.Size(122, 22)
        Me.buttonTextoLOIxmevio.TabIndex = 59
        Me.buttonTextoLOIxmevio.Text = "Texto envío al Ixmevio"
        Me.buttonTextoLOIxmevio.UseVisualStyleBackColor = True
        Me.buttonTextoLOIxmevio.Visible = False
        '
        'TextBoxDatosCSACE
        '
        Me.TextBoxDatosCSACE.AllowChangeColor = False
        Me.TextBoxDatosCSACE.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxDatosCSACE.DecimalNumber = 0.0R
        Me.TextBoxDatosCSACE.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxDatosCSACE.Location = New System.Drawing.Point(12, 650)
        Me.TextBoxDatosCSACE.MaxLength = 250
        Me.TextBoxDatosCSACE.Multiline = True
        Me.TextBoxDatosCSACE.Name = "TextBoxDatosCSACE"
        Me.TextBoxDatosCSACE.NumberOfDecimalDigits = 2
        Me.TextBoxDatosCSACE.ResourceKeyForTooltip = Nothing
        Me.TextBoxDatosCSACE.Size = New System.Drawing.Size(464, 132)
        Me.TextBoxDatosCSACE.StoreDecimalNumber = False
        Me.TextBoxDatosCSACE.TabIndex = 60
        Me.TextBoxDatosCSACE.Visible = False
        '
        'buttonSolicitarLOCSCAE
        '
        Me.buttonSolicitarLOCSCAE.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonSolicitarLOCSCAE.Location = New System.Drawing.Point(142, 595)
        Me.buttonSolicitarLOCSCAE.Name = "buttonSolicitarLOCSCAE"
        Me.buttonSolicitarLOCSCAE.ResourceKeyForBgImage = Nothing
        Me.buttonSolicitarLOCSCAE.ResourceKeyForTooltip = Nothing
        Me.buttonSolicitarLOCSCAE.Size = New System.Drawing.Size(112, 22)
        Me.buttonSolicitarLOCSCAE.TabIndex = 61
        Me.buttonSolicitarLOCSCAE.Text = "Solicitar al Ixmevio"
        Me.buttonSolicitarLOCSCAE.UseVisualStyleBackColor = True
        Me.buttonSolicitarLOCSCAE.Visible = False
        '
        'FormLibroDeOrdenesNuevo
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(742, 897)
        Me.Controls.Add(Me.buttonSolicitarLOCSCAE)
        Me.Controls.Add(Me.TextBoxDatosCSACE)
        Me.Controls.Add(Me.buttonTextoLOIxmevio)
        Me.Controls.Add(Me.labelAdvertencia)
        Me.Controls.Add(Me.LabelNumeroLibrosGenerados)
        Me.Controls.Add(Me.grpDatosGestion)
        Me.Controls.Add(Me.grpDatosLibro)
        Me.Controls.Add(Me.GridLibros)
        Me.Controls.Add(Me.WinLabelSituacion)
        Me.Controls.Add(Me.WinLabelSituacionDato)
        Me.Controls.Add(Me.WinButtonCancelar)
        Me.Controls.Add(Me.WinButtonGuardar)
        Me.Controls.Add(Me.TextBoxTitulo)
        Me.Controls.Add(Me.LabelTitulo)
        Me.Name = "FormLibroDeOrdenesNuevo"
        Me.Text = "FormLibroDeOrdenes"
        Me.Controls.SetChildIndex(Me.LabelTitulo, 0)
        Me.Controls.SetChildIndex(Me.TextBoxTitulo, 0)
        Me.Controls.SetChildIndex(Me.WinButtonGuardar, 0)
        Me.Controls.SetChildIndex(Me.WinButtonCancelar, 0)
        Me.Controls.SetChildIndex(Me.WinLabelSituacionDato, 0)
        Me.Controls.SetChildIndex(Me.WinLabelSituacion, 0)
        Me.Controls.SetChildIndex(Me.GridLibros, 0)
        Me.Controls.SetChildIndex(Me.grpDatosLibro, 0)
        Me.Controls.SetChildIndex(Me.grpDatosGestion, 0)
        Me.Controls.SetChildIndex(Me.LabelNumeroLibrosGenerados, 0)
        Me.Controls.SetChildIndex(Me.labelAdvertencia, 0)
        Me.Controls.SetChildIndex(Me.buttonTextoLOIxmevio, 0)
        Me.Controls.SetChildIndex(Me.TextBoxDatosCSACE, 0)
        Me.Controls.SetChildIndex(Me.buttonSolicitarLOCSCAE, 0)
        CType(Me.GridLibros, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDatosLibro.ResumeLayout(False)
        Me.grpDatosLibro.PerformLayout()
        CType(Me.picIconoPdf, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDatosGestion.ResumeLayout(False)
        Me.grpDatosGestion.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents GridLibros As System.Windows.Forms.DataGridView
    Friend WithEvents grpDatosLibro As Gui.Forms.WinGroupBox
    Friend WithEvents DateTimePickerFFinalizacion As Gui.Forms.WinDateTimePicker
    Friend WithEvents LabelFFinalizacion As Gui.Forms.WinLabel
    Friend WithEvents DateTimePickerFLicencia As Gui.Forms.WinDateTimePicker
    Friend WithEvents LabelFLicencia As Gui.Forms.WinLabel
    Friend WithEvents TextBoxCoordinadorSS As Gui.Forms.WinTextBox
    Friend WithEvents LabelCoordinadorSS As Gui.Forms.WinLabel
    Friend WithEvents TextBoxPropietario As Gui.Forms.WinTextBox
    Friend WithEvents DateTimePickerFInicio As Gui.Forms.WinDateTimePicker
    Friend WithEvents DateTimePickerFExpedicion As Gui.Forms.WinDateTimePicker
    Friend WithEvents LabelPropietario As Gui.Forms.WinLabel
    Friend WithEvents TextBoxArquitecto As Gui.Forms.WinTextBox
    Friend WithEvents LabelArquitecto As Gui.Forms.WinLabel
    Friend WithEvents TextBoxConstructor As Gui.Forms.WinTextBox
    Friend WithEvents LabelConstructor As Gui.Forms.WinLabel
    Friend WithEvents TextBoxAparejador As Gui.Forms.WinTextBox
    Friend WithEvents LabelAparejador As Gui.Forms.WinLabel
    Friend WithEvents TextBoxNumero As Gui.Forms.WinTextBox
    Friend WithEvents LabelNumero As Gui.Forms.WinLabel
    Friend WithEvents LabelFInicio As Gui.Forms.WinLabel
    Friend WithEvents LabelFExpedicion As Gui.Forms.WinLabel
    Friend WithEvents grpDatosGestion As Gui.Forms.WinGroupBox
    Friend WithEvents cmbEstatus As Gui.Forms.WinComboBox
    Friend WithEvents LabelEstatus As Gui.Forms.WinLabel
    Friend WithEvents DateTimePickerFRecepcion As Gui.Forms.WinDateTimePicker
    Friend WithEvents LabelFRecepcionTORTAFEN As Gui.Forms.WinLabel
    Friend WithEvents cmbFormato As Gui.Forms.WinComboBox
    Friend WithEvents LabelFormato As Gui.Forms.WinLabel
    Friend WithEvents LabelNumeroLibrosGenerados As Gui.Forms.WinLabel
    Friend WithEvents txtMotivoSolicitud As Gui.Forms.WinTextBox
    Friend WithEvents LabelMotivoSolicitud As Gui.Forms.WinLabel
    Friend WithEvents txtNumOrden As Gui.Forms.WinTextBox
    Friend WithEvents LabelNumeroOrden As Gui.Forms.WinLabel
    Friend WithEvents LabelEnlaceArchivo As Gui.Forms.WinLinkLabel
    Friend WithEvents picIconoPdf As Gui.Forms.WinPictureBox
    Friend WithEvents txtMotivoAnulacion As Gui.Forms.WinTextBox
    Friend WithEvents labelMotivoAnulacion As Gui.Forms.WinLabel
    Friend WithEvents labelAdvertencia As Gui.Forms.WinLabel
    Friend WithEvents labelProyectista As Gui.Forms.WinLabel
    Friend WithEvents TextBoxProyectista As Gui.Forms.WinTextBox
    Friend WithEvents buttonTextoLOIxmevio As Gui.Forms.WinButton
    Friend WithEvents TextBoxDatosCSACE As Gui.Forms.WinTextBox
    Friend WithEvents buttonSolicitarLOCSCAE As Gui.Forms.WinButton
End Class
