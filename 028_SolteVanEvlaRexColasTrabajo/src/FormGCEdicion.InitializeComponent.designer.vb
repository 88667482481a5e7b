Imports Syncfusion.Windows.Forms

Imports System.ComponentModel
Imports System.Windows.Forms

Imports Gui.Forms

Imports Generic.ServiceComponents
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Workflow
Imports SolteVan.ComponentesDeServidor.GestionEconomica

Partial Public Class FormGCEdicion

    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IContextMenuProvider

#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim GridStyleInfo2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Me.TextBoxCodigoIncidencia = New Gui.Forms.WinTextBox()
        Me.groupBoxSeguimiento = New Gui.Forms.WinGroupBox()
        Me.comboUsuarioCierre = New Gui.Forms.WinComboBox()
        Me.comboEstadoResolucion = New Gui.Forms.WinComboBox()
        Me.WinDateTimePickerFCierre = New Gui.Forms.WinDateTimePicker()
        Me.TextBoxObservaciones = New Gui.Forms.WinTextBox()
        Me.labelEstadoResolucion = New Gui.Forms.WinLabel()
        Me.labelFechaCierre = New Gui.Forms.WinLabel()
        Me.labelUsuarioCierra = New Gui.Forms.WinLabel()
        Me.comboEstado = New Gui.Forms.WinComboBox()
        Me.labelEstado = New Gui.Forms.WinLabel()
        Me.labelobservaciones = New Gui.Forms.WinLabel()
        Me.labelSolucion = New Gui.Forms.WinLabel()
        Me.textboxSolucion = New Gui.Forms.WinTextBox()
        Me.comboUsuarioRevisor = New Gui.Forms.WinComboBox()
        Me.LabelUsuariorevisor = New Gui.Forms.WinLabel()
        Me.textboxNCRelacionada = New Gui.Forms.WinTextBox()
        Me.labelNcRelacionada = New Gui.Forms.WinLabel()
        Me.CheckBoxEficaz = New Gui.Forms.WinCheckBox()
        Me.WinRoundPanel1 = New PanelRedondo()
        Me.WinButtonAceptar = New Gui.Forms.WinButton()
        Me.winButtonCancelar = New Gui.Forms.WinButton()
        Me.labelFApertura = New Gui.Forms.WinLabel()
        Me.comboTipoDeteccion = New Gui.Forms.WinComboBox()
        Me.labelTipoDeteccion = New Gui.Forms.WinLabel()
        Me.comboProcesos = New Gui.Forms.WinComboBox()
        Me.labelProceso = New Gui.Forms.WinLabel()
        Me.labelUsuarioCreador = New Gui.Forms.WinLabel()
        Me.comboUsuarioApertura = New Gui.Forms.WinComboBox()
        Me.labelAmbito = New Gui.Forms.WinLabel()
        Me.labelDescripcion = New Gui.Forms.WinLabel()
        Me.textboxDescripcion = New Gui.Forms.WinTextBox()
        Me.labelCausas = New Gui.Forms.WinLabel()
        Me.textBoxCausas = New Gui.Forms.WinTextBox()
        Me.labelUsuarioActual = New Gui.Forms.WinLabel()
        Me.comboUsuarioActual = New Gui.Forms.WinComboBox()
        Me.comboPrioridad = New Gui.Forms.WinComboBox()
        Me.labelPrioridad = New Gui.Forms.WinLabel()
        Me.labelCodigo = New Gui.Forms.WinLabel()
        Me.GridUsuariosResponsables = New Gui.Forms.WinDataGrid()
        Me.GridAcciones = New Gui.Forms.WinDataGrid()
        Me.groupboxUsuariosAcciones = New Gui.Forms.WinGroupBox()
        Me.comboUsuarioAccion = New Gui.Forms.WinComboBox()
        Me.dtPickerFechaFinal = New Gui.Forms.WinDateTimePicker()
        Me.dtPickerFechaInicial = New Gui.Forms.WinDateTimePicker()
        Me.picturefechainicial = New Gui.Forms.WinPictureBox()
        Me.textboxIdAccion = New Gui.Forms.WinTextBox()
        Me.NUpDownduracionSeg = New Gui.Forms.WinNumericUpDown()
        Me.NUpDownduracion = New Gui.Forms.WinNumericUpDown()
        Me.LabelSegundos = New Gui.Forms.WinLabel()
        Me.textboxAccion = New Gui.Forms.WinTextBox()
        Me.labelminutos = New Gui.Forms.WinLabel()
        Me.pictureFechaFinal = New Gui.Forms.WinPictureBox()
        Me.buttonAccionToGrid = New Gui.Forms.WinButton()
        Me.labelAccion = New Gui.Forms.WinLabel()
        Me.buttonUsuarioToGrid = New Gui.Forms.WinButton()
        Me.dtPickerFechaFinalUsu = New Gui.Forms.WinDateTimePicker()
        Me.dtPickerFechaInicialUsu = New Gui.Forms.WinDateTimePicker()
        Me.groupBoxIncidencia = New Gui.Forms.WinGroupBox()
        Me.WinPictureExp = New Gui.Forms.WinPictureBox()
        Me.WinDateTimePickerApertura = New Gui.Forms.WinDateTimePicker()
        Me.textboxCodExpediente = New Gui.Forms.WinTextBox()
        Me.textboxcolegiado = New Gui.Forms.WinTextBox()
        Me.labelExpediente = New Gui.Forms.WinLabel()
        Me.textboxDocumento = New Gui.Forms.WinTextBox()
        Me.comboAmbito = New Gui.Forms.WinComboBox()
        Me.labelColegiado = New Gui.Forms.WinLabel()
        Me.groupSGC = New Gui.Forms.WinGroupBox()
        Me.groupboxUsuarios = New Gui.Forms.WinGroupBox()
        Me.picturefechainicialusu = New Gui.Forms.WinPictureBox()
        Me.pictureFechaFinalusu = New Gui.Forms.WinPictureBox()
        Me.comboUsuario = New Gui.Forms.WinComboBox()
        Me.groupBoxSeguimiento.SuspendLayout()
        Me.WinRoundPanel1.SuspendLayout()
        CType(Me.GridUsuariosResponsables, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridAcciones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupboxUsuariosAcciones.SuspendLayout()
        CType(Me.NUpDownduracionSeg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUpDownduracion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupBoxIncidencia.SuspendLayout()
        Me.groupSGC.SuspendLayout()
        Me.groupboxUsuarios.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextBoxCodigoIncidencia
        '
        Me.TextBoxCodigoIncidencia.AllowChangeColor = False
        Me.TextBoxCodigoIncidencia.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxCodigoIncidencia.DecimalNumber = CType(0, Double)
        Me.TextBoxCodigoIncidencia.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxCodigoIncidencia.Location = New System.Drawing.Point(104, 18)
        Me.TextBoxCodigoIncidencia.MaxLength = 9
        Me.TextBoxCodigoIncidencia.Name = "TextBoxCodigoIncidencia"
        Me.TextBoxCodigoIncidencia.NumberOfDecimalDigits = 2
        Me.TextBoxCodigoIncidencia.ResourceKeyForTooltip = Nothing
        Me.TextBoxCodigoIncidencia.Size = New System.Drawing.Size(80, 22)
        Me.TextBoxCodigoIncidencia.StoreDecimalNumber = False
        Me.TextBoxCodigoIncidencia.TabIndex = 0
        Me.TextBoxCodigoIncidencia.Text = ""
        '
        'groupBoxSeguimiento
        '
        Me.groupBoxSeguimiento.AllowChangeColor = False
        Me.groupBoxSeguimiento.Controls.Add(Me.comboUsuarioCierre)
        Me.groupBoxSeguimiento.Controls.Add(Me.comboEstadoResolucion)
        Me.groupBoxSeguimiento.Controls.Add(Me.WinDateTimePickerFCierre)
        Me.groupBoxSeguimiento.Controls.Add(Me.TextBoxObservaciones)
        Me.groupBoxSeguimiento.Controls.Add(Me.labelEstadoResolucion)
        Me.groupBoxSeguimiento.Controls.Add(Me.labelFechaCierre)
        Me.groupBoxSeguimiento.Controls.Add(Me.labelUsuarioCierra)
        Me.groupBoxSeguimiento.Controls.Add(Me.comboEstado)
        Me.groupBoxSeguimiento.Controls.Add(Me.labelEstado)
        Me.groupBoxSeguimiento.Controls.Add(Me.labelobservaciones)
        Me.groupBoxSeguimiento.Controls.Add(Me.labelSolucion)
        Me.groupBoxSeguimiento.Controls.Add(Me.textboxSolucion)
        Me.groupBoxSeguimiento.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBoxSeguimiento.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxSeguimiento.Location = New System.Drawing.Point(8, 536)
        Me.groupBoxSeguimiento.Name = "groupBoxSeguimiento"
        Me.groupBoxSeguimiento.Size = New System.Drawing.Size(784, 128)
        Me.groupBoxSeguimiento.TabIndex = 30
        Me.groupBoxSeguimiento.TabStop = False
        Me.groupBoxSeguimiento.text = "Seguimiento"
        '
        'comboUsuarioCierre
        '
        Me.comboUsuarioCierre.AllowChangeColor = False
        Me.comboUsuarioCierre.AutoComplete = True
        Me.comboUsuarioCierre.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboUsuarioCierre.DisplayMember = Nothing
        Me.comboUsuarioCierre.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboUsuarioCierre.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboUsuarioCierre.Location = New System.Drawing.Point(650, 18)
        Me.comboUsuarioCierre.Name = "comboUsuarioCierre"

        Me.comboUsuarioCierre.ResourceKeyForTooltip = Nothing
        Me.comboUsuarioCierre.Size = New System.Drawing.Size(128, 22)
        Me.comboUsuarioCierre.TabIndex = 34
        Me.comboUsuarioCierre.ValueMember = Nothing
        '
        'comboEstadoResolucion
        '
        Me.comboEstadoResolucion.AllowChangeColor = False
        Me.comboEstadoResolucion.AutoComplete = False
        Me.comboEstadoResolucion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboEstadoResolucion.DisplayMember = Nothing
        Me.comboEstadoResolucion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboEstadoResolucion.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboEstadoResolucion.Location = New System.Drawing.Point(264, 18)
        Me.comboEstadoResolucion.Name = "comboEstadoResolucion"

        Me.comboEstadoResolucion.ResourceKeyForTooltip = Nothing
        Me.comboEstadoResolucion.Size = New System.Drawing.Size(96, 22)
        Me.comboEstadoResolucion.TabIndex = 32
        Me.comboEstadoResolucion.ValueMember = Nothing
        '
        'WinDateTimePickerFCierre
        '
        Me.WinDateTimePickerFCierre.AllowChangeColor = False
        Me.WinDateTimePickerFCierre.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFCierre.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFCierre.CustomFormat = "dd-MM-yyyy HH:mm"
        Me.WinDateTimePickerFCierre.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinDateTimePickerFCierre.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.WinDateTimePickerFCierre.Location = New System.Drawing.Point(424, 18)
        Me.WinDateTimePickerFCierre.Name = "WinDateTimePickerFCierre"
        Me.WinDateTimePickerFCierre.ShowCheckBox = True
        Me.WinDateTimePickerFCierre.Size = New System.Drawing.Size(140, 22)
        Me.WinDateTimePickerFCierre.TabIndex = 33
        '
        'TextBoxObservaciones
        '
        Me.TextBoxObservaciones.AllowChangeColor = False
        Me.TextBoxObservaciones.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxObservaciones.DecimalNumber = CType(0, Double)
        Me.TextBoxObservaciones.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxObservaciones.Location = New System.Drawing.Point(90, 82)
        Me.TextBoxObservaciones.MaxLength = 1000
        Me.TextBoxObservaciones.Multiline = True
        Me.TextBoxObservaciones.Name = "TextBoxObservaciones"
        Me.TextBoxObservaciones.NumberOfDecimalDigits = 0
        Me.TextBoxObservaciones.ResourceKeyForTooltip = Nothing
        Me.TextBoxObservaciones.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxObservaciones.Size = New System.Drawing.Size(688, 36)
        Me.TextBoxObservaciones.StoreDecimalNumber = False
        Me.TextBoxObservaciones.TabIndex = 36
        Me.TextBoxObservaciones.Text = ""
        '
        'labelEstadoResolucion
        '
        Me.labelEstadoResolucion.AllowChangeColor = False
        Me.labelEstadoResolucion.BackColor = System.Drawing.SystemColors.Window
        Me.labelEstadoResolucion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEstadoResolucion.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelEstadoResolucion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEstadoResolucion.Location = New System.Drawing.Point(192, 18)
        Me.labelEstadoResolucion.Multiline = True
        Me.labelEstadoResolucion.Name = "labelEstadoResolucion"
        Me.labelEstadoResolucion.ReadOnly = True
        Me.labelEstadoResolucion.ResourceKeyForTooltip = Nothing
        Me.labelEstadoResolucion.Size = New System.Drawing.Size(72, 24)
        Me.labelEstadoResolucion.TabIndex = 294
        Me.labelEstadoResolucion.TabStop = False
        Me.labelEstadoResolucion.Text = "Estado res.:"
        '
        'labelFechaCierre
        '
        Me.labelFechaCierre.AllowChangeColor = False
        Me.labelFechaCierre.BackColor = System.Drawing.SystemColors.Window
        Me.labelFechaCierre.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaCierre.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelFechaCierre.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaCierre.Location = New System.Drawing.Point(360, 18)
        Me.labelFechaCierre.Multiline = True
        Me.labelFechaCierre.Name = "labelFechaCierre"
        Me.labelFechaCierre.ReadOnly = True
        Me.labelFechaCierre.ResourceKeyForTooltip = Nothing
        Me.labelFechaCierre.Size = New System.Drawing.Size(64, 24)
        Me.labelFechaCierre.TabIndex = 292
        Me.labelFechaCierre.TabStop = False
        Me.labelFechaCierre.Text = "F. Cierre:"
        Me.labelFechaCierre.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labelUsuarioCierra
        '
        Me.labelUsuarioCierra.AllowChangeColor = False
        Me.labelUsuarioCierra.BackColor = System.Drawing.SystemColors.Window
        Me.labelUsuarioCierra.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelUsuarioCierra.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelUsuarioCierra.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelUsuarioCierra.Location = New System.Drawing.Point(565, 18)
        Me.labelUsuarioCierra.Multiline = True
        Me.labelUsuarioCierra.Name = "labelUsuarioCierra"
        Me.labelUsuarioCierra.ReadOnly = True
        Me.labelUsuarioCierra.ResourceKeyForTooltip = Nothing
        Me.labelUsuarioCierra.Size = New System.Drawing.Size(88, 17)
        Me.labelUsuarioCierra.TabIndex = 291
        Me.labelUsuarioCierra.TabStop = False
        Me.labelUsuarioCierra.Text = "Usuario cierre:"
        '
        'comboEstado
        '
        Me.comboEstado.AllowChangeColor = False
        Me.comboEstado.AutoComplete = False
        Me.comboEstado.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboEstado.DisplayMember = Nothing
        Me.comboEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboEstado.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboEstado.Location = New System.Drawing.Point(90, 18)
        Me.comboEstado.Name = "comboEstado"

        Me.comboEstado.ResourceKeyForTooltip = Nothing
        Me.comboEstado.Size = New System.Drawing.Size(102, 22)
        Me.comboEstado.TabIndex = 31
        Me.comboEstado.ValueMember = Nothing
        '
        'labelEstado
        '
        Me.labelEstado.AllowChangeColor = False
        Me.labelEstado.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelEstado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEstado.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelEstado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEstado.Location = New System.Drawing.Point(4, 18)
        Me.labelEstado.Multiline = True
        Me.labelEstado.Name = "labelEstado"
        Me.labelEstado.ReadOnly = True
        Me.labelEstado.ResourceKeyForTooltip = Nothing
        Me.labelEstado.Size = New System.Drawing.Size(80, 24)
        Me.labelEstado.TabIndex = 1
        Me.labelEstado.TabStop = False
        Me.labelEstado.Text = "Estado:"
        '
        'labelobservaciones
        '
        Me.labelobservaciones.AllowChangeColor = False
        Me.labelobservaciones.BackColor = System.Drawing.SystemColors.Window
        Me.labelobservaciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelobservaciones.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelobservaciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelobservaciones.Location = New System.Drawing.Point(4, 82)
        Me.labelobservaciones.Multiline = True
        Me.labelobservaciones.Name = "labelobservaciones"
        Me.labelobservaciones.ReadOnly = True
        Me.labelobservaciones.ResourceKeyForTooltip = Nothing
        Me.labelobservaciones.Size = New System.Drawing.Size(88, 24)
        Me.labelobservaciones.TabIndex = 306
        Me.labelobservaciones.TabStop = False
        Me.labelobservaciones.Text = "Observaciones:"
        '
        'labelSolucion
        '
        Me.labelSolucion.AllowChangeColor = False
        Me.labelSolucion.BackColor = System.Drawing.SystemColors.Window
        Me.labelSolucion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelSolucion.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelSolucion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelSolucion.Location = New System.Drawing.Point(4, 46)
        Me.labelSolucion.Multiline = True
        Me.labelSolucion.Name = "labelSolucion"
        Me.labelSolucion.ReadOnly = True
        Me.labelSolucion.ResourceKeyForTooltip = Nothing
        Me.labelSolucion.Size = New System.Drawing.Size(80, 24)
        Me.labelSolucion.TabIndex = 297
        Me.labelSolucion.TabStop = False
        Me.labelSolucion.Text = "Solución"
        '
        'textboxSolucion
        '
        Me.textboxSolucion.AllowChangeColor = False
        Me.textboxSolucion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxSolucion.DecimalNumber = CType(0, Double)
        Me.textboxSolucion.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.textboxSolucion.Location = New System.Drawing.Point(90, 46)
        Me.textboxSolucion.MaxLength = 2000
        Me.textboxSolucion.Multiline = True
        Me.textboxSolucion.Name = "textboxSolucion"
        Me.textboxSolucion.NumberOfDecimalDigits = 0
        Me.textboxSolucion.ResourceKeyForTooltip = Nothing
        Me.textboxSolucion.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.textboxSolucion.Size = New System.Drawing.Size(688, 36)
        Me.textboxSolucion.StoreDecimalNumber = False
        Me.textboxSolucion.TabIndex = 35
        Me.textboxSolucion.Text = ""
        '
        'comboUsuarioRevisor
        '
        Me.comboUsuarioRevisor.AllowChangeColor = False
        Me.comboUsuarioRevisor.AutoComplete = True
        Me.comboUsuarioRevisor.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboUsuarioRevisor.DisplayMember = Nothing
        Me.comboUsuarioRevisor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboUsuarioRevisor.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboUsuarioRevisor.ItemHeight = 14
        Me.comboUsuarioRevisor.Location = New System.Drawing.Point(472, 34)
        Me.comboUsuarioRevisor.Name = "comboUsuarioRevisor"

        Me.comboUsuarioRevisor.ResourceKeyForTooltip = Nothing
        Me.comboUsuarioRevisor.Size = New System.Drawing.Size(128, 22)
        Me.comboUsuarioRevisor.TabIndex = 40
        Me.comboUsuarioRevisor.ValueMember = Nothing
        '
        'LabelUsuariorevisor
        '
        Me.LabelUsuariorevisor.AllowChangeColor = False
        Me.LabelUsuariorevisor.BackColor = System.Drawing.SystemColors.Window
        Me.LabelUsuariorevisor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelUsuariorevisor.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelUsuariorevisor.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelUsuariorevisor.Location = New System.Drawing.Point(472, 18)
        Me.LabelUsuariorevisor.Multiline = True
        Me.LabelUsuariorevisor.Name = "LabelUsuariorevisor"
        Me.LabelUsuariorevisor.ReadOnly = True
        Me.LabelUsuariorevisor.ResourceKeyForTooltip = Nothing
        Me.LabelUsuariorevisor.Size = New System.Drawing.Size(104, 17)
        Me.LabelUsuariorevisor.TabIndex = 326
        Me.LabelUsuariorevisor.TabStop = False
        Me.LabelUsuariorevisor.Text = "Usuario Revisor:"
        '
        'textboxNCRelacionada
        '
        Me.textboxNCRelacionada.AllowChangeColor = False
        Me.textboxNCRelacionada.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxNCRelacionada.DecimalNumber = CType(0, Double)
        Me.textboxNCRelacionada.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.textboxNCRelacionada.Location = New System.Drawing.Point(200, 18)
        Me.textboxNCRelacionada.MaxLength = 250
        Me.textboxNCRelacionada.Multiline = True
        Me.textboxNCRelacionada.Name = "textboxNCRelacionada"
        Me.textboxNCRelacionada.NumberOfDecimalDigits = 0
        Me.textboxNCRelacionada.ResourceKeyForTooltip = Nothing
        Me.textboxNCRelacionada.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.textboxNCRelacionada.Size = New System.Drawing.Size(264, 38)
        Me.textboxNCRelacionada.StoreDecimalNumber = False
        Me.textboxNCRelacionada.TabIndex = 39
        Me.textboxNCRelacionada.Text = ""
        '
        'labelNcRelacionada
        '
        Me.labelNcRelacionada.AllowChangeColor = False
        Me.labelNcRelacionada.BackColor = System.Drawing.SystemColors.Window
        Me.labelNcRelacionada.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNcRelacionada.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelNcRelacionada.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelNcRelacionada.Location = New System.Drawing.Point(88, 18)
        Me.labelNcRelacionada.Multiline = True
        Me.labelNcRelacionada.Name = "labelNcRelacionada"
        Me.labelNcRelacionada.ReadOnly = True
        Me.labelNcRelacionada.ResourceKeyForTooltip = Nothing
        Me.labelNcRelacionada.Size = New System.Drawing.Size(112, 32)
        Me.labelNcRelacionada.TabIndex = 328
        Me.labelNcRelacionada.TabStop = False
        Me.labelNcRelacionada.Text = "Nc Relacionada"
        '
        'CheckBoxEficaz
        '
        Me.CheckBoxEficaz.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxEficaz.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxEficaz.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxEficaz.Location = New System.Drawing.Point(16, 18)
        Me.CheckBoxEficaz.Name = "CheckBoxEficaz"
        Me.CheckBoxEficaz.ResourceKeyForTooltip = Nothing
        Me.CheckBoxEficaz.Size = New System.Drawing.Size(64, 16)
        Me.CheckBoxEficaz.TabIndex = 38
        Me.CheckBoxEficaz.Text = "Eficaz"
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonAceptar)
        Me.WinRoundPanel1.Controls.Add(Me.winButtonCancelar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(624, 680)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(155, 40)
        Me.WinRoundPanel1.TabIndex = 41
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(8, 8)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(66, 24)
        Me.WinButtonAceptar.TabIndex = 42
        Me.WinButtonAceptar.Text = "Guardar"
        '
        'winButtonCancelar
        '
        Me.winButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.winButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.winButtonCancelar.Location = New System.Drawing.Point(81, 8)
        Me.winButtonCancelar.Name = "winButtonCancelar"
        Me.winButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.winButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.winButtonCancelar.Size = New System.Drawing.Size(66, 24)
        Me.winButtonCancelar.TabIndex = 43
        Me.winButtonCancelar.Text = "Cancelar"
        '
        'labelFApertura
        '
        Me.labelFApertura.AllowChangeColor = False
        Me.labelFApertura.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFApertura.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFApertura.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelFApertura.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFApertura.Location = New System.Drawing.Point(312, 16)
        Me.labelFApertura.Multiline = True
        Me.labelFApertura.Name = "labelFApertura"
        Me.labelFApertura.ReadOnly = True
        Me.labelFApertura.ResourceKeyForTooltip = Nothing
        Me.labelFApertura.Size = New System.Drawing.Size(80, 24)
        Me.labelFApertura.TabIndex = 53
        Me.labelFApertura.TabStop = False
        Me.labelFApertura.Text = "F. Apertura:"
        '
        'comboTipoDeteccion
        '
        Me.comboTipoDeteccion.AllowChangeColor = False
        Me.comboTipoDeteccion.AutoComplete = False
        Me.comboTipoDeteccion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboTipoDeteccion.DisplayMember = Nothing
        Me.comboTipoDeteccion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTipoDeteccion.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboTipoDeteccion.Location = New System.Drawing.Point(104, 46)
        Me.comboTipoDeteccion.Name = "comboTipoDeteccion"

        Me.comboTipoDeteccion.ResourceKeyForTooltip = Nothing
        Me.comboTipoDeteccion.Size = New System.Drawing.Size(192, 22)
        Me.comboTipoDeteccion.TabIndex = 2
        Me.comboTipoDeteccion.ValueMember = Nothing
        '
        'labelTipoDeteccion
        '
        Me.labelTipoDeteccion.AllowChangeColor = False
        Me.labelTipoDeteccion.BackColor = System.Drawing.SystemColors.Window
        Me.labelTipoDeteccion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipoDeteccion.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelTipoDeteccion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTipoDeteccion.Location = New System.Drawing.Point(8, 46)
        Me.labelTipoDeteccion.Multiline = True
        Me.labelTipoDeteccion.Name = "labelTipoDeteccion"
        Me.labelTipoDeteccion.ReadOnly = True
        Me.labelTipoDeteccion.ResourceKeyForTooltip = Nothing
        Me.labelTipoDeteccion.Size = New System.Drawing.Size(96, 16)
        Me.labelTipoDeteccion.TabIndex = 55
        Me.labelTipoDeteccion.TabStop = False
        Me.labelTipoDeteccion.Text = "Tipo Detección:"
        '
        'comboProcesos
        '
        Me.comboProcesos.AllowChangeColor = False
        Me.comboProcesos.AutoComplete = False
        Me.comboProcesos.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboProcesos.DisplayMember = Nothing
        Me.comboProcesos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboProcesos.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboProcesos.Location = New System.Drawing.Point(392, 48)
        Me.comboProcesos.Name = "comboProcesos"

        Me.comboProcesos.ResourceKeyForTooltip = Nothing
        Me.comboProcesos.Size = New System.Drawing.Size(200, 22)
        Me.comboProcesos.TabIndex = 3
        Me.comboProcesos.ValueMember = Nothing
        '
        'labelProceso
        '
        Me.labelProceso.AllowChangeColor = False
        Me.labelProceso.BackColor = System.Drawing.SystemColors.Window
        Me.labelProceso.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelProceso.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelProceso.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelProceso.Location = New System.Drawing.Point(312, 46)
        Me.labelProceso.Multiline = True
        Me.labelProceso.Name = "labelProceso"
        Me.labelProceso.ReadOnly = True
        Me.labelProceso.ResourceKeyForTooltip = Nothing
        Me.labelProceso.Size = New System.Drawing.Size(80, 24)
        Me.labelProceso.TabIndex = 57
        Me.labelProceso.TabStop = False
        Me.labelProceso.Text = "Proceso"
        '
        'labelUsuarioCreador
        '
        Me.labelUsuarioCreador.AllowChangeColor = False
        Me.labelUsuarioCreador.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelUsuarioCreador.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelUsuarioCreador.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelUsuarioCreador.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelUsuarioCreador.Location = New System.Drawing.Point(40, 24)
        Me.labelUsuarioCreador.Multiline = True
        Me.labelUsuarioCreador.Name = "labelUsuarioCreador"
        Me.labelUsuarioCreador.ReadOnly = True
        Me.labelUsuarioCreador.ResourceKeyForTooltip = Nothing
        Me.labelUsuarioCreador.Size = New System.Drawing.Size(104, 17)
        Me.labelUsuarioCreador.TabIndex = 289
        Me.labelUsuarioCreador.TabStop = False
        Me.labelUsuarioCreador.Text = "Usuario Apertura:"
        '
        'comboUsuarioApertura
        '
        Me.comboUsuarioApertura.AllowChangeColor = False
        Me.comboUsuarioApertura.AutoComplete = True
        Me.comboUsuarioApertura.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboUsuarioApertura.DisplayMember = Nothing
        Me.comboUsuarioApertura.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboUsuarioApertura.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboUsuarioApertura.Location = New System.Drawing.Point(144, 24)
        Me.comboUsuarioApertura.Name = "comboUsuarioApertura"

        Me.comboUsuarioApertura.ResourceKeyForTooltip = Nothing
        Me.comboUsuarioApertura.Size = New System.Drawing.Size(128, 22)
        Me.comboUsuarioApertura.TabIndex = 13
        Me.comboUsuarioApertura.ValueMember = Nothing
        '
        'labelAmbito
        '
        Me.labelAmbito.AllowChangeColor = False
        Me.labelAmbito.BackColor = System.Drawing.SystemColors.Window
        Me.labelAmbito.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAmbito.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelAmbito.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelAmbito.Location = New System.Drawing.Point(8, 70)
        Me.labelAmbito.Multiline = True
        Me.labelAmbito.Name = "labelAmbito"
        Me.labelAmbito.ReadOnly = True
        Me.labelAmbito.ResourceKeyForTooltip = Nothing
        Me.labelAmbito.Size = New System.Drawing.Size(72, 24)
        Me.labelAmbito.TabIndex = 291
        Me.labelAmbito.TabStop = False
        Me.labelAmbito.Text = "Ambito"
        '
        'labelDescripcion
        '
        Me.labelDescripcion.AllowChangeColor = False
        Me.labelDescripcion.BackColor = System.Drawing.SystemColors.Window
        Me.labelDescripcion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDescripcion.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelDescripcion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDescripcion.Location = New System.Drawing.Point(8, 98)
        Me.labelDescripcion.Multiline = True
        Me.labelDescripcion.Name = "labelDescripcion"
        Me.labelDescripcion.ReadOnly = True
        Me.labelDescripcion.ResourceKeyForTooltip = Nothing
        Me.labelDescripcion.Size = New System.Drawing.Size(80, 24)
        Me.labelDescripcion.TabIndex = 293
        Me.labelDescripcion.TabStop = False
        Me.labelDescripcion.Text = "Descripcion"
        '
        'textboxDescripcion
        '
        Me.textboxDescripcion.AllowChangeColor = False
        Me.textboxDescripcion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxDescripcion.DecimalNumber = CType(0, Double)
        Me.textboxDescripcion.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.textboxDescripcion.Location = New System.Drawing.Point(104, 98)
        Me.textboxDescripcion.MaxLength = 1000
        Me.textboxDescripcion.Multiline = True
        Me.textboxDescripcion.Name = "textboxDescripcion"
        Me.textboxDescripcion.NumberOfDecimalDigits = 0
        Me.textboxDescripcion.ResourceKeyForTooltip = Nothing
        Me.textboxDescripcion.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.textboxDescripcion.Size = New System.Drawing.Size(672, 36)
        Me.textboxDescripcion.StoreDecimalNumber = False
        Me.textboxDescripcion.TabIndex = 9
        Me.textboxDescripcion.Text = ""
        '
        'labelCausas
        '
        Me.labelCausas.AllowChangeColor = False
        Me.labelCausas.BackColor = System.Drawing.SystemColors.Window
        Me.labelCausas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCausas.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelCausas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCausas.Location = New System.Drawing.Point(8, 134)
        Me.labelCausas.Multiline = True
        Me.labelCausas.Name = "labelCausas"
        Me.labelCausas.ReadOnly = True
        Me.labelCausas.ResourceKeyForTooltip = Nothing
        Me.labelCausas.Size = New System.Drawing.Size(80, 24)
        Me.labelCausas.TabIndex = 295
        Me.labelCausas.TabStop = False
        Me.labelCausas.Text = "Causas"
        '
        'textBoxCausas
        '
        Me.textBoxCausas.AllowChangeColor = False
        Me.textBoxCausas.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxCausas.DecimalNumber = CType(0, Double)
        Me.textBoxCausas.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.textBoxCausas.Location = New System.Drawing.Point(104, 134)
        Me.textBoxCausas.MaxLength = 1000
        Me.textBoxCausas.Multiline = True
        Me.textBoxCausas.Name = "textBoxCausas"
        Me.textBoxCausas.NumberOfDecimalDigits = 0
        Me.textBoxCausas.ResourceKeyForTooltip = Nothing
        Me.textBoxCausas.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.textBoxCausas.Size = New System.Drawing.Size(672, 36)
        Me.textBoxCausas.StoreDecimalNumber = False
        Me.textBoxCausas.TabIndex = 10
        Me.textBoxCausas.Text = ""
        '
        'labelUsuarioActual
        '
        Me.labelUsuarioActual.AllowChangeColor = False
        Me.labelUsuarioActual.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelUsuarioActual.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelUsuarioActual.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelUsuarioActual.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelUsuarioActual.Location = New System.Drawing.Point(40, 56)
        Me.labelUsuarioActual.Multiline = True
        Me.labelUsuarioActual.Name = "labelUsuarioActual"
        Me.labelUsuarioActual.ReadOnly = True
        Me.labelUsuarioActual.ResourceKeyForTooltip = Nothing
        Me.labelUsuarioActual.Size = New System.Drawing.Size(104, 18)
        Me.labelUsuarioActual.TabIndex = 304
        Me.labelUsuarioActual.TabStop = False
        Me.labelUsuarioActual.Text = "Usuario Actual:"
        '
        'comboUsuarioActual
        '
        Me.comboUsuarioActual.AllowChangeColor = False
        Me.comboUsuarioActual.AutoComplete = True
        Me.comboUsuarioActual.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboUsuarioActual.DisplayMember = Nothing
        Me.comboUsuarioActual.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboUsuarioActual.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboUsuarioActual.Location = New System.Drawing.Point(144, 56)
        Me.comboUsuarioActual.Name = "comboUsuarioActual"

        Me.comboUsuarioActual.ResourceKeyForTooltip = Nothing
        Me.comboUsuarioActual.Size = New System.Drawing.Size(128, 22)
        Me.comboUsuarioActual.TabIndex = 14
        Me.comboUsuarioActual.ValueMember = Nothing
        '
        'comboPrioridad
        '
        Me.comboPrioridad.AllowChangeColor = False
        Me.comboPrioridad.AutoComplete = True
        Me.comboPrioridad.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboPrioridad.DisplayMember = Nothing
        Me.comboPrioridad.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboPrioridad.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboPrioridad.Location = New System.Drawing.Point(672, 46)
        Me.comboPrioridad.Name = "comboPrioridad"

        Me.comboPrioridad.ResourceKeyForTooltip = Nothing
        Me.comboPrioridad.Size = New System.Drawing.Size(104, 22)
        Me.comboPrioridad.TabIndex = 4
        Me.comboPrioridad.ValueMember = Nothing
        '
        'labelPrioridad
        '
        Me.labelPrioridad.AllowChangeColor = False
        Me.labelPrioridad.BackColor = System.Drawing.SystemColors.Window
        Me.labelPrioridad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPrioridad.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPrioridad.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPrioridad.Location = New System.Drawing.Point(600, 46)
        Me.labelPrioridad.Multiline = True
        Me.labelPrioridad.Name = "labelPrioridad"
        Me.labelPrioridad.ReadOnly = True
        Me.labelPrioridad.ResourceKeyForTooltip = Nothing
        Me.labelPrioridad.Size = New System.Drawing.Size(72, 24)
        Me.labelPrioridad.TabIndex = 324
        Me.labelPrioridad.TabStop = False
        Me.labelPrioridad.Text = "Prioridade:"
        Me.labelPrioridad.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labelCodigo
        '
        Me.labelCodigo.AllowChangeColor = False
        Me.labelCodigo.BackColor = System.Drawing.SystemColors.Window
        Me.labelCodigo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCodigo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelCodigo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCodigo.Location = New System.Drawing.Point(8, 18)
        Me.labelCodigo.Multiline = True
        Me.labelCodigo.Name = "labelCodigo"
        Me.labelCodigo.ReadOnly = True
        Me.labelCodigo.ResourceKeyForTooltip = Nothing
        Me.labelCodigo.Size = New System.Drawing.Size(96, 24)
        Me.labelCodigo.TabIndex = 325
        Me.labelCodigo.TabStop = False
        Me.labelCodigo.Text = "Codigo"
        '
        'GridUsuariosResponsables
        '
        Me.GridUsuariosResponsables.ActivateCurrentCellBehavior = Syncfusion.Windows.Forms.Grid.GridCellActivateAction.None
        Me.GridUsuariosResponsables.AllowDragSelectedCols = True
        Me.GridUsuariosResponsables.AllowResizeToFit = False
        Me.GridUsuariosResponsables.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridUsuariosResponsables.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.GridUsuariosResponsables.ControllerOptions = CType(115, Syncfusion.Windows.Forms.Grid.GridControllerOptions)
        Me.GridUsuariosResponsables.ExtendedTextColumns = Nothing
        Me.GridUsuariosResponsables.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridUsuariosResponsables.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridUsuariosResponsables.Location = New System.Drawing.Point(328, 18)
        Me.GridUsuariosResponsables.Name = "GridUsuariosResponsables"
        Me.GridUsuariosResponsables.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.GridUsuariosResponsables.ResourceKeyForTooltip = "TextToolTipVerEncargante"
        Me.GridUsuariosResponsables.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridUsuariosResponsables.ShowHandCursor = True
        Me.GridUsuariosResponsables.ShowPopUpForText = True
        Me.GridUsuariosResponsables.Size = New System.Drawing.Size(448, 73)
        Me.GridUsuariosResponsables.SortBehavior = CType(1, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridUsuariosResponsables.TabIndex = 15
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridUsuariosResponsables.TableStyle = GridStyleInfo1
        Me.GridUsuariosResponsables.Text = "WinDataGrid2"
        Me.GridUsuariosResponsables.ThemesEnabled = True
        '
        'GridAcciones
        '
        Me.GridAcciones.AllowDragSelectedCols = True
        Me.GridAcciones.AllowResizeToFit = False
        Me.GridAcciones.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridAcciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.GridAcciones.ControllerOptions = CType(115, Syncfusion.Windows.Forms.Grid.GridControllerOptions)
        Me.GridAcciones.ExtendedTextColumns = Nothing
        Me.GridAcciones.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridAcciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridAcciones.Location = New System.Drawing.Point(8, 18)
        Me.GridAcciones.Name = "GridAcciones"

        Me.GridAcciones.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.GridAcciones.ResourceKeyForTooltip = "TextToolTipVerColegiado"
        Me.GridAcciones.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridAcciones.ShowHandCursor = True
        Me.GridAcciones.ShowPopUpForText = False
        Me.GridAcciones.Size = New System.Drawing.Size(768, 116)
        Me.GridAcciones.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridAcciones.TabIndex = 21
        GridStyleInfo2.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo2.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo2.Font.Bold = False
        GridStyleInfo2.Font.Facename = "Tahoma"
        GridStyleInfo2.Font.Italic = False
        GridStyleInfo2.Font.Size = 8.0!
        GridStyleInfo2.Font.Strikeout = False
        GridStyleInfo2.Font.Underline = False
        Me.GridAcciones.TableStyle = GridStyleInfo2
        Me.GridAcciones.ThemesEnabled = True
        '
        'groupboxUsuariosAcciones
        '
        Me.groupboxUsuariosAcciones.AllowChangeColor = False
        Me.groupboxUsuariosAcciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.groupboxUsuariosAcciones.Controls.Add(Me.comboUsuarioAccion)
        Me.groupboxUsuariosAcciones.Controls.Add(Me.dtPickerFechaFinal)
        Me.groupboxUsuariosAcciones.Controls.Add(Me.dtPickerFechaInicial)
        Me.groupboxUsuariosAcciones.Controls.Add(Me.picturefechainicial)
        Me.groupboxUsuariosAcciones.Controls.Add(Me.textboxIdAccion)
        Me.groupboxUsuariosAcciones.Controls.Add(Me.NUpDownduracionSeg)
        Me.groupboxUsuariosAcciones.Controls.Add(Me.NUpDownduracion)
        Me.groupboxUsuariosAcciones.Controls.Add(Me.LabelSegundos)
        Me.groupboxUsuariosAcciones.Controls.Add(Me.textboxAccion)
        Me.groupboxUsuariosAcciones.Controls.Add(Me.labelminutos)
        Me.groupboxUsuariosAcciones.Controls.Add(Me.pictureFechaFinal)
        Me.groupboxUsuariosAcciones.Controls.Add(Me.buttonAccionToGrid)
        Me.groupboxUsuariosAcciones.Controls.Add(Me.GridAcciones)
        Me.groupboxUsuariosAcciones.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupboxUsuariosAcciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupboxUsuariosAcciones.Location = New System.Drawing.Point(8, 326)
        Me.groupboxUsuariosAcciones.Name = "groupboxUsuariosAcciones"
        Me.groupboxUsuariosAcciones.Size = New System.Drawing.Size(784, 196)
        Me.groupboxUsuariosAcciones.TabIndex = 20
        Me.groupboxUsuariosAcciones.TabStop = False
        Me.groupboxUsuariosAcciones.text = "Usuarios responsables Incidencia y Acciones"
        '
        'comboUsuarioAccion
        '
        Me.comboUsuarioAccion.AllowChangeColor = False
        Me.comboUsuarioAccion.AutoComplete = True
        Me.comboUsuarioAccion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboUsuarioAccion.DisplayMember = Nothing
        Me.comboUsuarioAccion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboUsuarioAccion.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboUsuarioAccion.Location = New System.Drawing.Point(351, 144)
        Me.comboUsuarioAccion.Name = "comboUsuarioAccion"

        Me.comboUsuarioAccion.ResourceKeyForTooltip = Nothing
        Me.comboUsuarioAccion.Size = New System.Drawing.Size(114, 21)
        Me.comboUsuarioAccion.TabIndex = 24
        Me.comboUsuarioAccion.ValueMember = Nothing
        Me.comboUsuarioAccion.Visible = False
        '
        'dtPickerFechaFinal
        '
        Me.dtPickerFechaFinal.AllowChangeColor = False
        Me.dtPickerFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtPickerFechaFinal.Checked = False
        Me.dtPickerFechaFinal.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtPickerFechaFinal.CustomFormat = "dd-MM-yy HH:mm:ss"
        Me.dtPickerFechaFinal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtPickerFechaFinal.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtPickerFechaFinal.Location = New System.Drawing.Point(640, 144)
        Me.dtPickerFechaFinal.Name = "dtPickerFechaFinal"
        Me.dtPickerFechaFinal.ShowCheckBox = True
        Me.dtPickerFechaFinal.Size = New System.Drawing.Size(136, 21)
        Me.dtPickerFechaFinal.TabIndex = 26
        Me.dtPickerFechaFinal.Visible = False
        '
        'dtPickerFechaInicial
        '
        Me.dtPickerFechaInicial.AllowChangeColor = False
        Me.dtPickerFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtPickerFechaInicial.Checked = False
        Me.dtPickerFechaInicial.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtPickerFechaInicial.CustomFormat = "dd-MM-yy HH:mm:ss"
        Me.dtPickerFechaInicial.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtPickerFechaInicial.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtPickerFechaInicial.Location = New System.Drawing.Point(487, 144)
        Me.dtPickerFechaInicial.Name = "dtPickerFechaInicial"
        Me.dtPickerFechaInicial.Size = New System.Drawing.Size(121, 21)
        Me.dtPickerFechaInicial.TabIndex = 25
        Me.dtPickerFechaInicial.Value = New Date(2008, 3, 28, 13, 18, 0, 0)
        Me.dtPickerFechaInicial.Visible = False
        '
        'picturefechainicial
        '
        Me.picturefechainicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picturefechainicial.Location = New System.Drawing.Point(466, 144)
        Me.picturefechainicial.Name = "picturefechainicial"
        Me.picturefechainicial.ResourceKeyForTooltip = Nothing
        Me.picturefechainicial.Size = New System.Drawing.Size(24, 24)
        Me.picturefechainicial.TabIndex = 343
        Me.picturefechainicial.TabStop = False
        Me.picturefechainicial.Visible = False
        '
        'textboxIdAccion
        '
        Me.textboxIdAccion.AllowChangeColor = False
        Me.textboxIdAccion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxIdAccion.DecimalNumber = CType(0, Double)
        Me.textboxIdAccion.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.textboxIdAccion.Location = New System.Drawing.Point(28, 144)
        Me.textboxIdAccion.MaxLength = 2
        Me.textboxIdAccion.Name = "textboxIdAccion"
        Me.textboxIdAccion.NumberOfDecimalDigits = 0
        Me.textboxIdAccion.ResourceKeyForTooltip = Nothing
        Me.textboxIdAccion.Size = New System.Drawing.Size(19, 21)
        Me.textboxIdAccion.StoreDecimalNumber = False
        Me.textboxIdAccion.TabIndex = 22
        Me.textboxIdAccion.Text = ""
        '
        'NUpDownduracionSeg
        '
        Me.NUpDownduracionSeg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.NUpDownduracionSeg.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.NUpDownduracionSeg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NUpDownduracionSeg.Location = New System.Drawing.Point(682, 168)
        Me.NUpDownduracionSeg.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.NUpDownduracionSeg.Name = "NUpDownduracionSeg"
        Me.NUpDownduracionSeg.ResourceKeyForTooltip = Nothing
        Me.NUpDownduracionSeg.Size = New System.Drawing.Size(36, 21)
        Me.NUpDownduracionSeg.TabIndex = 28
        Me.NUpDownduracionSeg.Value = New Decimal(New Integer() {59, 0, 0, 0})
        Me.NUpDownduracionSeg.Visible = False
        '
        'NUpDownduracion
        '
        Me.NUpDownduracion.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.NUpDownduracion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.NUpDownduracion.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NUpDownduracion.Location = New System.Drawing.Point(640, 168)
        Me.NUpDownduracion.Maximum = New Decimal(New Integer() {108000, 0, 0, 0})
        Me.NUpDownduracion.Name = "NUpDownduracion"
        Me.NUpDownduracion.ResourceKeyForTooltip = Nothing
        Me.NUpDownduracion.Size = New System.Drawing.Size(44, 21)
        Me.NUpDownduracion.TabIndex = 27
        Me.NUpDownduracion.Visible = False
        '
        'LabelSegundos
        '
        Me.LabelSegundos.AllowChangeColor = False
        Me.LabelSegundos.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelSegundos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelSegundos.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSegundos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelSegundos.Location = New System.Drawing.Point(680, 152)
        Me.LabelSegundos.Multiline = True
        Me.LabelSegundos.Name = "LabelSegundos"
        Me.LabelSegundos.ReadOnly = True
        Me.LabelSegundos.ResourceKeyForTooltip = Nothing
        Me.LabelSegundos.Size = New System.Drawing.Size(24, 16)
        Me.LabelSegundos.TabIndex = 341
        Me.LabelSegundos.TabStop = False
        Me.LabelSegundos.Text = "seg."
        Me.LabelSegundos.Visible = False
        '
        'textboxAccion
        '
        Me.textboxAccion.AllowChangeColor = False
        Me.textboxAccion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxAccion.DecimalNumber = CType(0, Double)
        Me.textboxAccion.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.textboxAccion.Location = New System.Drawing.Point(48, 144)
        Me.textboxAccion.MaxLength = 1000
        Me.textboxAccion.Multiline = True
        Me.textboxAccion.Name = "textboxAccion"
        Me.textboxAccion.NumberOfDecimalDigits = 0
        Me.textboxAccion.ResourceKeyForTooltip = Nothing
        Me.textboxAccion.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.textboxAccion.Size = New System.Drawing.Size(301, 45)
        Me.textboxAccion.StoreDecimalNumber = False
        Me.textboxAccion.TabIndex = 23
        Me.textboxAccion.Text = ""
        Me.textboxAccion.Visible = False
        '
        'labelminutos
        '
        Me.labelminutos.AllowChangeColor = False
        Me.labelminutos.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelminutos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelminutos.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelminutos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelminutos.Location = New System.Drawing.Point(616, 168)
        Me.labelminutos.Multiline = True
        Me.labelminutos.Name = "labelminutos"
        Me.labelminutos.ReadOnly = True
        Me.labelminutos.ResourceKeyForTooltip = Nothing
        Me.labelminutos.Size = New System.Drawing.Size(22, 16)
        Me.labelminutos.TabIndex = 340
        Me.labelminutos.TabStop = False
        Me.labelminutos.Text = "min."
        Me.labelminutos.Visible = False
        '
        'pictureFechaFinal
        '
        Me.pictureFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureFechaFinal.Location = New System.Drawing.Point(619, 144)
        Me.pictureFechaFinal.Name = "pictureFechaFinal"
        Me.pictureFechaFinal.ResourceKeyForTooltip = Nothing
        Me.pictureFechaFinal.Size = New System.Drawing.Size(20, 24)
        Me.pictureFechaFinal.TabIndex = 342
        Me.pictureFechaFinal.TabStop = False
        Me.pictureFechaFinal.Visible = False
        '
        'buttonAccionToGrid
        '
        Me.buttonAccionToGrid.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAccionToGrid.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAccionToGrid.Location = New System.Drawing.Point(722, 166)
        Me.buttonAccionToGrid.Name = "buttonAccionToGrid"
        Me.buttonAccionToGrid.ResourceKeyForBgImage = Nothing
        Me.buttonAccionToGrid.ResourceKeyForTooltip = Nothing
        Me.buttonAccionToGrid.Size = New System.Drawing.Size(54, 24)
        Me.buttonAccionToGrid.TabIndex = 29
        Me.buttonAccionToGrid.Text = "Modificar"
        Me.buttonAccionToGrid.Visible = False
        '
        'labelAccion
        '
        Me.labelAccion.AllowChangeColor = False
        Me.labelAccion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelAccion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAccion.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelAccion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelAccion.Location = New System.Drawing.Point(312, 720)
        Me.labelAccion.Multiline = True
        Me.labelAccion.Name = "labelAccion"
        Me.labelAccion.ReadOnly = True
        Me.labelAccion.ResourceKeyForTooltip = Nothing
        Me.labelAccion.Size = New System.Drawing.Size(48, 16)
        Me.labelAccion.TabIndex = 331
        Me.labelAccion.TabStop = False
        Me.labelAccion.Text = "Accion"
        Me.labelAccion.Visible = False
        '
        'buttonUsuarioToGrid
        '
        Me.buttonUsuarioToGrid.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonUsuarioToGrid.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonUsuarioToGrid.Location = New System.Drawing.Point(722, 95)
        Me.buttonUsuarioToGrid.Name = "buttonUsuarioToGrid"
        Me.buttonUsuarioToGrid.ResourceKeyForBgImage = Nothing
        Me.buttonUsuarioToGrid.ResourceKeyForTooltip = Nothing
        Me.buttonUsuarioToGrid.Size = New System.Drawing.Size(54, 24)
        Me.buttonUsuarioToGrid.TabIndex = 19
        Me.buttonUsuarioToGrid.Text = "Modificar"
        Me.buttonUsuarioToGrid.Visible = False
        '
        'dtPickerFechaFinalUsu
        '
        Me.dtPickerFechaFinalUsu.AllowChangeColor = False
        Me.dtPickerFechaFinalUsu.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtPickerFechaFinalUsu.Checked = False
        Me.dtPickerFechaFinalUsu.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtPickerFechaFinalUsu.CustomFormat = "dd-MM-yy HH:mm"
        Me.dtPickerFechaFinalUsu.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtPickerFechaFinalUsu.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtPickerFechaFinalUsu.Location = New System.Drawing.Point(607, 98)
        Me.dtPickerFechaFinalUsu.Name = "dtPickerFechaFinalUsu"
        Me.dtPickerFechaFinalUsu.ShowCheckBox = True
        Me.dtPickerFechaFinalUsu.Size = New System.Drawing.Size(113, 21)
        Me.dtPickerFechaFinalUsu.TabIndex = 18
        Me.dtPickerFechaFinalUsu.Visible = False
        '
        'dtPickerFechaInicialUsu
        '
        Me.dtPickerFechaInicialUsu.AllowChangeColor = False
        Me.dtPickerFechaInicialUsu.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtPickerFechaInicialUsu.Checked = False
        Me.dtPickerFechaInicialUsu.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtPickerFechaInicialUsu.CustomFormat = "dd-MM-yy HH:mm"
        Me.dtPickerFechaInicialUsu.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtPickerFechaInicialUsu.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtPickerFechaInicialUsu.Location = New System.Drawing.Point(487, 98)
        Me.dtPickerFechaInicialUsu.Name = "dtPickerFechaInicialUsu"
        Me.dtPickerFechaInicialUsu.Size = New System.Drawing.Size(99, 21)
        Me.dtPickerFechaInicialUsu.TabIndex = 17
        Me.dtPickerFechaInicialUsu.Value = New Date(2008, 3, 28, 13, 18, 0, 0)
        Me.dtPickerFechaInicialUsu.Visible = False
        '
        'groupBoxIncidencia
        '
        Me.groupBoxIncidencia.AllowChangeColor = False
        Me.groupBoxIncidencia.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.groupBoxIncidencia.Controls.Add(Me.WinPictureExp)
        Me.groupBoxIncidencia.Controls.Add(Me.WinDateTimePickerApertura)
        Me.groupBoxIncidencia.Controls.Add(Me.comboTipoDeteccion)
        Me.groupBoxIncidencia.Controls.Add(Me.textboxDescripcion)
        Me.groupBoxIncidencia.Controls.Add(Me.labelCausas)
        Me.groupBoxIncidencia.Controls.Add(Me.textBoxCausas)
        Me.groupBoxIncidencia.Controls.Add(Me.labelDescripcion)
        Me.groupBoxIncidencia.Controls.Add(Me.textboxCodExpediente)
        Me.groupBoxIncidencia.Controls.Add(Me.labelPrioridad)
        Me.groupBoxIncidencia.Controls.Add(Me.labelAmbito)
        Me.groupBoxIncidencia.Controls.Add(Me.labelCodigo)
        Me.groupBoxIncidencia.Controls.Add(Me.comboPrioridad)
        Me.groupBoxIncidencia.Controls.Add(Me.textboxcolegiado)
        Me.groupBoxIncidencia.Controls.Add(Me.labelExpediente)
        Me.groupBoxIncidencia.Controls.Add(Me.textboxDocumento)
        Me.groupBoxIncidencia.Controls.Add(Me.labelFApertura)
        Me.groupBoxIncidencia.Controls.Add(Me.comboAmbito)
        Me.groupBoxIncidencia.Controls.Add(Me.labelColegiado)
        Me.groupBoxIncidencia.Controls.Add(Me.labelTipoDeteccion)
        Me.groupBoxIncidencia.Controls.Add(Me.TextBoxCodigoIncidencia)
        Me.groupBoxIncidencia.Controls.Add(Me.comboProcesos)
        Me.groupBoxIncidencia.Controls.Add(Me.labelProceso)
        Me.groupBoxIncidencia.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBoxIncidencia.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupBoxIncidencia.Location = New System.Drawing.Point(8, 4)
        Me.groupBoxIncidencia.Name = "groupBoxIncidencia"
        Me.groupBoxIncidencia.Size = New System.Drawing.Size(784, 178)
        Me.groupBoxIncidencia.TabIndex = 0
        Me.groupBoxIncidencia.TabStop = False
        Me.groupBoxIncidencia.text = "Incidencia"
        '
        'WinPictureExp
        '
        Me.WinPictureExp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinPictureExp.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPictureExp.Location = New System.Drawing.Point(478, 75)
        Me.WinPictureExp.Name = "WinPictureExp"
        Me.WinPictureExp.ResourceKeyForTooltip = ""
        Me.WinPictureExp.Size = New System.Drawing.Size(16, 15)
        Me.WinPictureExp.TabIndex = 343
        Me.WinPictureExp.TabStop = False
        Me.WinPictureExp.Visible = False
        '
        'WinDateTimePickerApertura
        '
        Me.WinDateTimePickerApertura.AllowChangeColor = False
        Me.WinDateTimePickerApertura.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerApertura.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerApertura.CustomFormat = "dd-MM-yyyy HH:mm"
        Me.WinDateTimePickerApertura.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerApertura.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.WinDateTimePickerApertura.Location = New System.Drawing.Point(392, 16)
        Me.WinDateTimePickerApertura.Name = "WinDateTimePickerApertura"
        Me.WinDateTimePickerApertura.Size = New System.Drawing.Size(136, 24)
        Me.WinDateTimePickerApertura.TabIndex = 342
        '
        'textboxCodExpediente
        '
        Me.textboxCodExpediente.AllowChangeColor = False
        Me.textboxCodExpediente.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxCodExpediente.DecimalNumber = CType(0, Double)
        Me.textboxCodExpediente.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.textboxCodExpediente.Location = New System.Drawing.Point(392, 74)
        Me.textboxCodExpediente.MaxLength = 9
        Me.textboxCodExpediente.Name = "textboxCodExpediente"
        Me.textboxCodExpediente.NumberOfDecimalDigits = 0
        Me.textboxCodExpediente.ResourceKeyForTooltip = Nothing
        Me.textboxCodExpediente.Size = New System.Drawing.Size(66, 22)
        Me.textboxCodExpediente.StoreDecimalNumber = False
        Me.textboxCodExpediente.TabIndex = 6
        Me.textboxCodExpediente.Text = ""
        '
        'textboxcolegiado
        '
        Me.textboxcolegiado.AllowChangeColor = False
        Me.textboxcolegiado.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxcolegiado.DecimalNumber = CType(0, Double)
        Me.textboxcolegiado.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.textboxcolegiado.Location = New System.Drawing.Point(672, 74)
        Me.textboxcolegiado.MaxLength = 5
        Me.textboxcolegiado.Name = "textboxcolegiado"
        Me.textboxcolegiado.NumberOfDecimalDigits = 0
        Me.textboxcolegiado.ResourceKeyForTooltip = Nothing
        Me.textboxcolegiado.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.textboxcolegiado.Size = New System.Drawing.Size(56, 22)
        Me.textboxcolegiado.StoreDecimalNumber = False
        Me.textboxcolegiado.TabIndex = 8
        Me.textboxcolegiado.Text = ""
        '
        'labelExpediente
        '
        Me.labelExpediente.AllowChangeColor = False
        Me.labelExpediente.BackColor = System.Drawing.SystemColors.Window
        Me.labelExpediente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelExpediente.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelExpediente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelExpediente.Location = New System.Drawing.Point(312, 74)
        Me.labelExpediente.Multiline = True
        Me.labelExpediente.Name = "labelExpediente"
        Me.labelExpediente.ReadOnly = True
        Me.labelExpediente.ResourceKeyForTooltip = Nothing
        Me.labelExpediente.Size = New System.Drawing.Size(80, 18)
        Me.labelExpediente.TabIndex = 341
        Me.labelExpediente.TabStop = False
        Me.labelExpediente.Text = "Expediente"
        '
        'textboxDocumento
        '
        Me.textboxDocumento.AllowChangeColor = False
        Me.textboxDocumento.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxDocumento.DecimalNumber = CType(0, Double)
        Me.textboxDocumento.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.textboxDocumento.Location = New System.Drawing.Point(458, 74)
        Me.textboxDocumento.MaxLength = 2
        Me.textboxDocumento.Name = "textboxDocumento"
        Me.textboxDocumento.NumberOfDecimalDigits = 0
        Me.textboxDocumento.ResourceKeyForTooltip = Nothing
        Me.textboxDocumento.Size = New System.Drawing.Size(20, 22)
        Me.textboxDocumento.StoreDecimalNumber = False
        Me.textboxDocumento.TabIndex = 7
        Me.textboxDocumento.Text = ""
        '
        'comboAmbito
        '
        Me.comboAmbito.AllowChangeColor = False
        Me.comboAmbito.AutoComplete = True
        Me.comboAmbito.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboAmbito.DisplayMember = Nothing
        Me.comboAmbito.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboAmbito.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboAmbito.ItemHeight = 14
        Me.comboAmbito.Location = New System.Drawing.Point(104, 72)
        Me.comboAmbito.Name = "comboAmbito"

        Me.comboAmbito.ResourceKeyForTooltip = Nothing
        Me.comboAmbito.Size = New System.Drawing.Size(192, 22)
        Me.comboAmbito.TabIndex = 5
        Me.comboAmbito.ValueMember = Nothing
        '
        'labelColegiado
        '
        Me.labelColegiado.AllowChangeColor = False
        Me.labelColegiado.BackColor = System.Drawing.SystemColors.Window
        Me.labelColegiado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelColegiado.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelColegiado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColegiado.Location = New System.Drawing.Point(624, 74)
        Me.labelColegiado.Multiline = True
        Me.labelColegiado.Name = "labelColegiado"
        Me.labelColegiado.ReadOnly = True
        Me.labelColegiado.ResourceKeyForTooltip = Nothing
        Me.labelColegiado.Size = New System.Drawing.Size(48, 18)
        Me.labelColegiado.TabIndex = 340
        Me.labelColegiado.TabStop = False
        Me.labelColegiado.Text = "Nº Col."
        Me.labelColegiado.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'groupSGC
        '
        Me.groupSGC.AllowChangeColor = False
        Me.groupSGC.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.groupSGC.Controls.Add(Me.textboxNCRelacionada)
        Me.groupSGC.Controls.Add(Me.comboUsuarioRevisor)
        Me.groupSGC.Controls.Add(Me.LabelUsuariorevisor)
        Me.groupSGC.Controls.Add(Me.CheckBoxEficaz)
        Me.groupSGC.Controls.Add(Me.labelNcRelacionada)
        Me.groupSGC.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupSGC.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.groupSGC.Location = New System.Drawing.Point(8, 672)
        Me.groupSGC.Name = "groupSGC"
        Me.groupSGC.Size = New System.Drawing.Size(608, 64)
        Me.groupSGC.TabIndex = 37
        Me.groupSGC.TabStop = False
        Me.groupSGC.text = "SGC"
        '
        'groupboxUsuarios
        '
        Me.groupboxUsuarios.AllowChangeColor = False
        Me.groupboxUsuarios.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.groupboxUsuarios.Controls.Add(Me.dtPickerFechaInicialUsu)
        Me.groupboxUsuarios.Controls.Add(Me.picturefechainicialusu)
        Me.groupboxUsuarios.Controls.Add(Me.dtPickerFechaFinalUsu)
        Me.groupboxUsuarios.Controls.Add(Me.pictureFechaFinalusu)
        Me.groupboxUsuarios.Controls.Add(Me.comboUsuario)
        Me.groupboxUsuarios.Controls.Add(Me.comboUsuarioActual)
        Me.groupboxUsuarios.Controls.Add(Me.GridUsuariosResponsables)
        Me.groupboxUsuarios.Controls.Add(Me.comboUsuarioApertura)
        Me.groupboxUsuarios.Controls.Add(Me.buttonUsuarioToGrid)
        Me.groupboxUsuarios.Controls.Add(Me.labelUsuarioActual)
        Me.groupboxUsuarios.Controls.Add(Me.labelUsuarioCreador)
        Me.groupboxUsuarios.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupboxUsuarios.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupboxUsuarios.Location = New System.Drawing.Point(8, 192)
        Me.groupboxUsuarios.Name = "groupboxUsuarios"
        Me.groupboxUsuarios.Size = New System.Drawing.Size(784, 124)
        Me.groupboxUsuarios.TabIndex = 11
        Me.groupboxUsuarios.TabStop = False
        Me.groupboxUsuarios.text = "Usuarios responsables"
        '
        'picturefechainicialusu
        '
        Me.picturefechainicialusu.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picturefechainicialusu.Location = New System.Drawing.Point(466, 98)
        Me.picturefechainicialusu.Name = "picturefechainicialusu"
        Me.picturefechainicialusu.ResourceKeyForTooltip = Nothing
        Me.picturefechainicialusu.Size = New System.Drawing.Size(24, 24)
        Me.picturefechainicialusu.TabIndex = 352
        Me.picturefechainicialusu.TabStop = False
        Me.picturefechainicialusu.Visible = False
        '
        'pictureFechaFinalusu
        '
        Me.pictureFechaFinalusu.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureFechaFinalusu.Location = New System.Drawing.Point(586, 98)
        Me.pictureFechaFinalusu.Name = "pictureFechaFinalusu"
        Me.pictureFechaFinalusu.ResourceKeyForTooltip = Nothing
        Me.pictureFechaFinalusu.Size = New System.Drawing.Size(24, 24)
        Me.pictureFechaFinalusu.TabIndex = 351
        Me.pictureFechaFinalusu.TabStop = False
        Me.pictureFechaFinalusu.Visible = False
        '
        'comboUsuario
        '
        Me.comboUsuario.AllowChangeColor = False
        Me.comboUsuario.AutoComplete = True
        Me.comboUsuario.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboUsuario.DisplayMember = Nothing
        Me.comboUsuario.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboUsuario.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboUsuario.Location = New System.Drawing.Point(351, 98)
        Me.comboUsuario.Name = "comboUsuario"

        Me.comboUsuario.ResourceKeyForTooltip = Nothing
        Me.comboUsuario.Size = New System.Drawing.Size(114, 21)
        Me.comboUsuario.TabIndex = 16
        Me.comboUsuario.ValueMember = Nothing
        '
        'FormGCEdicion
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(832, 766)
        Me.Controls.Add(Me.groupboxUsuarios)
        Me.Controls.Add(Me.groupSGC)
        Me.Controls.Add(Me.groupboxUsuariosAcciones)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.groupBoxSeguimiento)
        Me.Controls.Add(Me.groupBoxIncidencia)
        Me.Controls.Add(Me.labelAccion)
        Me.Name = "FormGCEdicion"
        Me.Controls.SetChildIndex(Me.labelAccion, 0)
        Me.Controls.SetChildIndex(Me.groupBoxIncidencia, 0)
        Me.Controls.SetChildIndex(Me.groupBoxSeguimiento, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.groupboxUsuariosAcciones, 0)
        Me.Controls.SetChildIndex(Me.groupSGC, 0)
        Me.Controls.SetChildIndex(Me.groupboxUsuarios, 0)
        Me.groupBoxSeguimiento.ResumeLayout(False)
        Me.WinRoundPanel1.ResumeLayout(False)
        CType(Me.GridUsuariosResponsables, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridAcciones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupboxUsuariosAcciones.ResumeLayout(False)
        CType(Me.NUpDownduracionSeg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUpDownduracion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupBoxIncidencia.ResumeLayout(False)
        Me.groupSGC.ResumeLayout(False)
        Me.groupboxUsuarios.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region


End Class
