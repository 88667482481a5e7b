<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormLibroDeIncidencias
    Inherits Gui.Forms.WinForm

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents WinTextBoxTitulo As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelAutorPlanSeguridad As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxAutorPlanSeguridad As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelFPrestacion As Gui.Forms.WinLabel
    Friend WithEvents WinLabelFAprobacion As Gui.Forms.WinLabel
    Friend WithEvents WinLabelTitulo As Gui.Forms.WinLabel
    Friend WithEvents WinLabelNumero As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxNumero As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelFecha As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxColegio As Gui.Forms.WinTextBox
    Friend WithEvents WinTextBoxDelegacion As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelCoordinadorSS As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxCoordinadorSS As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelDireccionF As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxAutoridaLR As Gui.Forms.WinTextBox
    Friend WithEvents WinTextBoxDireccionF As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelConstructor As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxConstructor As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelPropiedad As Gui.Forms.WinLabel
    Friend WithEvents WinLabelOficina As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxPropiedad As Gui.Forms.WinTextBox
    Friend WithEvents WinTextBoxOficinaSP As Gui.Forms.WinTextBox
    Friend WithEvents WinButtonGuardar As Gui.Forms.WinButton
    Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents WinLabelColegio As Gui.Forms.WinLabel
    Friend WithEvents WinLabelAutoridadLR As Gui.Forms.WinLabel
    Friend WithEvents WinDateTimePickerFecha As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinDateTimePickerPresentacion As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinDateTimePickerAprobacion As Gui.Forms.WinDateTimePicker
    Friend WithEvents PrintPreviewDialog1 As System.Windows.Forms.PrintPreviewDialog
    Protected Friend WithEvents WinRoundPanel1 As SolteVan.EvlaRex.PanelRedondo
    Protected Friend WithEvents RecordNavigationControlIncidencias As Syncfusion.Windows.Forms.RecordNavigationControl
    Friend WithEvents WinLabelSituacion As Gui.Forms.WinLabel
    Friend WithEvents WinLabelMunicipio As Gui.Forms.WinLabel
    Friend WithEvents WinLabelExpediente As Gui.Forms.WinLabel
    Friend WithEvents WinLabelSituacionDato As Gui.Forms.WinLabel
    Friend WithEvents WinLabelMunicipioDato As Gui.Forms.WinLabel
    Friend WithEvents WinLabelExpedienteDato As Gui.Forms.WinLabel
    Friend WithEvents checkBoxImpreso As Gui.Forms.WinCheckBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormLibroDeIncidencias))
        Me.WinLabelTitulo = New Gui.Forms.WinLabel()
        Me.WinTextBoxTitulo = New Gui.Forms.WinTextBox()
        Me.WinLabelAutorPlanSeguridad = New Gui.Forms.WinLabel()
        Me.WinTextBoxAutorPlanSeguridad = New Gui.Forms.WinTextBox()
        Me.WinLabelFPrestacion = New Gui.Forms.WinLabel()
        Me.WinLabelFAprobacion = New Gui.Forms.WinLabel()
        Me.WinLabelNumero = New Gui.Forms.WinLabel()
        Me.WinTextBoxNumero = New Gui.Forms.WinTextBox()
        Me.WinLabelFecha = New Gui.Forms.WinLabel()
        Me.WinLabelColegio = New Gui.Forms.WinLabel()
        Me.WinTextBoxColegio = New Gui.Forms.WinTextBox()
        Me.WinTextBoxDelegacion = New Gui.Forms.WinTextBox()
        Me.WinLabelCoordinadorSS = New Gui.Forms.WinLabel()
        Me.WinTextBoxCoordinadorSS = New Gui.Forms.WinTextBox()
        Me.WinLabelAutoridadLR = New Gui.Forms.WinLabel()
        Me.WinLabelDireccionF = New Gui.Forms.WinLabel()
        Me.WinTextBoxAutoridaLR = New Gui.Forms.WinTextBox()
        Me.WinTextBoxDireccionF = New Gui.Forms.WinTextBox()
        Me.WinLabelConstructor = New Gui.Forms.WinLabel()
        Me.WinTextBoxConstructor = New Gui.Forms.WinTextBox()
        Me.WinLabelPropiedad = New Gui.Forms.WinLabel()
        Me.WinLabelOficina = New Gui.Forms.WinLabel()
        Me.WinTextBoxPropiedad = New Gui.Forms.WinTextBox()
        Me.WinTextBoxOficinaSP = New Gui.Forms.WinTextBox()
        Me.WinButtonGuardar = New Gui.Forms.WinButton()
        Me.WinButtonCancelar = New Gui.Forms.WinButton()
        Me.WinDateTimePickerFecha = New Gui.Forms.WinDateTimePicker()
        Me.WinDateTimePickerPresentacion = New Gui.Forms.WinDateTimePicker()
        Me.WinDateTimePickerAprobacion = New Gui.Forms.WinDateTimePicker()
        Me.RecordNavigationControlIncidencias = New Syncfusion.Windows.Forms.RecordNavigationControl()
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo()
        Me.PrintPreviewDialog1 = New System.Windows.Forms.PrintPreviewDialog()
        Me.WinLabelSituacion = New Gui.Forms.WinLabel()
        Me.WinLabelMunicipio = New Gui.Forms.WinLabel()
        Me.WinLabelExpediente = New Gui.Forms.WinLabel()
        Me.WinLabelSituacionDato = New Gui.Forms.WinLabel()
        Me.WinLabelMunicipioDato = New Gui.Forms.WinLabel()
        Me.WinLabelExpedienteDato = New Gui.Forms.WinLabel()
        Me.checkBoxImpreso = New Gui.Forms.WinCheckBox()
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'WinLabelTitulo
        '
        Me.WinLabelTitulo.AllowChangeColor = False
        Me.WinLabelTitulo.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelTitulo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelTitulo.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelTitulo.Location = New System.Drawing.Point(15, 15)
        Me.WinLabelTitulo.Multiline = True
        Me.WinLabelTitulo.Name = "WinLabelTitulo"
        Me.WinLabelTitulo.ReadOnly = True
        Me.WinLabelTitulo.ResourceKeyForTooltip = Nothing
        Me.WinLabelTitulo.Size = New System.Drawing.Size(50, 17)
        Me.WinLabelTitulo.TabIndex = 4
        Me.WinLabelTitulo.TabStop = False
        Me.WinLabelTitulo.Text = "Obra:"
        '
        'WinTextBoxTitulo
        '
        Me.WinTextBoxTitulo.AllowChangeColor = False
        Me.WinTextBoxTitulo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxTitulo.DecimalNumber = 0.0R
        Me.WinTextBoxTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxTitulo.Location = New System.Drawing.Point(96, 15)
        Me.WinTextBoxTitulo.MaxLength = 250
        Me.WinTextBoxTitulo.Name = "WinTextBoxTitulo"
        Me.WinTextBoxTitulo.NumberOfDecimalDigits = 2
        Me.WinTextBoxTitulo.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxTitulo.Size = New System.Drawing.Size(504, 24)
        Me.WinTextBoxTitulo.StoreDecimalNumber = False
        Me.WinTextBoxTitulo.TabIndex = 5
        '
        'WinLabelAutorPlanSeguridad
        '
        Me.WinLabelAutorPlanSeguridad.AllowChangeColor = False
        Me.WinLabelAutorPlanSeguridad.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelAutorPlanSeguridad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelAutorPlanSeguridad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelAutorPlanSeguridad.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelAutorPlanSeguridad.Location = New System.Drawing.Point(15, 110)
        Me.WinLabelAutorPlanSeguridad.Multiline = True
        Me.WinLabelAutorPlanSeguridad.Name = "WinLabelAutorPlanSeguridad"
        Me.WinLabelAutorPlanSeguridad.ReadOnly = True
        Me.WinLabelAutorPlanSeguridad.ResourceKeyForTooltip = Nothing
        Me.WinLabelAutorPlanSeguridad.Size = New System.Drawing.Size(150, 20)
        Me.WinLabelAutorPlanSeguridad.TabIndex = 14
        Me.WinLabelAutorPlanSeguridad.TabStop = False
        Me.WinLabelAutorPlanSeguridad.Text = "Autor plan de seguridad:"
        '
        'WinTextBoxAutorPlanSeguridad
        '
        Me.WinTextBoxAutorPlanSeguridad.AllowChangeColor = False
        Me.WinTextBoxAutorPlanSeguridad.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxAutorPlanSeguridad.DecimalNumber = 0.0R
        Me.WinTextBoxAutorPlanSeguridad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxAutorPlanSeguridad.Location = New System.Drawing.Point(170, 110)
        Me.WinTextBoxAutorPlanSeguridad.MaxLength = 250
        Me.WinTextBoxAutorPlanSeguridad.Name = "WinTextBoxAutorPlanSeguridad"
        Me.WinTextBoxAutorPlanSeguridad.NumberOfDecimalDigits = 2
        Me.WinTextBoxAutorPlanSeguridad.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxAutorPlanSeguridad.Size = New System.Drawing.Size(430, 24)
        Me.WinTextBoxAutorPlanSeguridad.StoreDecimalNumber = False
        Me.WinTextBoxAutorPlanSeguridad.TabIndex = 15
        '
        'WinLabelFPrestacion
        '
        Me.WinLabelFPrestacion.AllowChangeColor = False
        Me.WinLabelFPrestacion.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelFPrestacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelFPrestacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelFPrestacion.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelFPrestacion.Location = New System.Drawing.Point(15, 160)
        Me.WinLabelFPrestacion.Multiline = True
        Me.WinLabelFPrestacion.Name = "WinLabelFPrestacion"
        Me.WinLabelFPrestacion.ReadOnly = True
        Me.WinLabelFPrestacion.ResourceKeyForTooltip = Nothing
        Me.WinLabelFPrestacion.Size = New System.Drawing.Size(150, 20)
        Me.WinLabelFPrestacion.TabIndex = 6
        Me.WinLabelFPrestacion.TabStop = False
        Me.WinLabelFPrestacion.Text = "Fecha Presentación:"
        '
        'WinLabelFAprobacion
        '
        Me.WinLabelFAprobacion.AllowChangeColor = False
        Me.WinLabelFAprobacion.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelFAprobacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelFAprobacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelFAprobacion.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelFAprobacion.Location = New System.Drawing.Point(325, 160)
        Me.WinLabelFAprobacion.Multiline = True
        Me.WinLabelFAprobacion.Name = "WinLabelFAprobacion"
        Me.WinLabelFAprobacion.ReadOnly = True
        Me.WinLabelFAprobacion.ResourceKeyForTooltip = Nothing
        Me.WinLabelFAprobacion.Size = New System.Drawing.Size(115, 20)
        Me.WinLabelFAprobacion.TabIndex = 8
        Me.WinLabelFAprobacion.TabStop = False
        Me.WinLabelFAprobacion.Text = "Fecha Aprobación:"
        '
        'WinLabelNumero
        '
        Me.WinLabelNumero.AllowChangeColor = False
        Me.WinLabelNumero.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelNumero.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNumero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelNumero.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelNumero.Location = New System.Drawing.Point(15, 300)
        Me.WinLabelNumero.Multiline = True
        Me.WinLabelNumero.Name = "WinLabelNumero"
        Me.WinLabelNumero.ReadOnly = True
        Me.WinLabelNumero.ResourceKeyForTooltip = Nothing
        Me.WinLabelNumero.Size = New System.Drawing.Size(150, 20)
        Me.WinLabelNumero.TabIndex = 0
        Me.WinLabelNumero.TabStop = False
        Me.WinLabelNumero.Text = "Libro de incidencias nº:"
        '
        'WinTextBoxNumero
        '
        Me.WinTextBoxNumero.AllowChangeColor = False
        Me.WinTextBoxNumero.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinTextBoxNumero.DecimalNumber = 0.0R
        Me.WinTextBoxNumero.Enabled = False
        Me.WinTextBoxNumero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNumero.Location = New System.Drawing.Point(170, 300)
        Me.WinTextBoxNumero.Name = "WinTextBoxNumero"
        Me.WinTextBoxNumero.NumberOfDecimalDigits = 2
        Me.WinTextBoxNumero.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNumero.Size = New System.Drawing.Size(70, 24)
        Me.WinTextBoxNumero.StoreDecimalNumber = False
        Me.WinTextBoxNumero.TabIndex = 1
        '
        'WinLabelFecha
        '
        Me.WinLabelFecha.AllowChangeColor = False
        Me.WinLabelFecha.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelFecha.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelFecha.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelFecha.Location = New System.Drawing.Point(430, 300)
        Me.WinLabelFecha.Multiline = True
        Me.WinLabelFecha.Name = "WinLabelFecha"
        Me.WinLabelFecha.ReadOnly = True
        Me.WinLabelFecha.ResourceKeyForTooltip = Nothing
        Me.WinLabelFecha.Size = New System.Drawing.Size(50, 20)
        Me.WinLabelFecha.TabIndex = 2
        Me.WinLabelFecha.TabStop = False
        Me.WinLabelFecha.Text = "Fecha:"
        '
        'WinLabelColegio
        '
        Me.WinLabelColegio.AllowChangeColor = False
        Me.WinLabelColegio.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelColegio.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelColegio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelColegio.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelColegio.Location = New System.Drawing.Point(15, 325)
        Me.WinLabelColegio.Multiline = True
        Me.WinLabelColegio.Name = "WinLabelColegio"
        Me.WinLabelColegio.ReadOnly = True
        Me.WinLabelColegio.ResourceKeyForTooltip = Nothing
        Me.WinLabelColegio.Size = New System.Drawing.Size(150, 20)
        Me.WinLabelColegio.TabIndex = 10
        Me.WinLabelColegio.TabStop = False
        Me.WinLabelColegio.Text = "Colegio:"
        '
        'WinTextBoxColegio
        '
        Me.WinTextBoxColegio.AllowChangeColor = False
        Me.WinTextBoxColegio.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxColegio.DecimalNumber = 0.0R
        Me.WinTextBoxColegio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxColegio.Location = New System.Drawing.Point(170, 325)
        Me.WinTextBoxColegio.MaxLength = 250
        Me.WinTextBoxColegio.Name = "WinTextBoxColegio"
        Me.WinTextBoxColegio.NumberOfDecimalDigits = 2
        Me.WinTextBoxColegio.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxColegio.Size = New System.Drawing.Size(430, 24)
        Me.WinTextBoxColegio.StoreDecimalNumber = False
        Me.WinTextBoxColegio.TabIndex = 11
        '
        'WinTextBoxDelegacion
        '
        Me.WinTextBoxDelegacion.AllowChangeColor = False
        Me.WinTextBoxDelegacion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxDelegacion.DecimalNumber = 0.0R
        Me.WinTextBoxDelegacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxDelegacion.Location = New System.Drawing.Point(170, 350)
        Me.WinTextBoxDelegacion.MaxLength = 250
        Me.WinTextBoxDelegacion.Name = "WinTextBoxDelegacion"
        Me.WinTextBoxDelegacion.NumberOfDecimalDigits = 2
        Me.WinTextBoxDelegacion.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxDelegacion.Size = New System.Drawing.Size(430, 24)
        Me.WinTextBoxDelegacion.StoreDecimalNumber = False
        Me.WinTextBoxDelegacion.TabIndex = 13
        '
        'WinLabelCoordinadorSS
        '
        Me.WinLabelCoordinadorSS.AllowChangeColor = False
        Me.WinLabelCoordinadorSS.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelCoordinadorSS.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelCoordinadorSS.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelCoordinadorSS.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelCoordinadorSS.Location = New System.Drawing.Point(15, 135)
        Me.WinLabelCoordinadorSS.Multiline = True
        Me.WinLabelCoordinadorSS.Name = "WinLabelCoordinadorSS"
        Me.WinLabelCoordinadorSS.ReadOnly = True
        Me.WinLabelCoordinadorSS.ResourceKeyForTooltip = Nothing
        Me.WinLabelCoordinadorSS.Size = New System.Drawing.Size(150, 20)
        Me.WinLabelCoordinadorSS.TabIndex = 16
        Me.WinLabelCoordinadorSS.TabStop = False
        Me.WinLabelCoordinadorSS.Text = "Coordinador SS:"
        '
        'WinTextBoxCoordinadorSS
        '
        Me.WinTextBoxCoordinadorSS.AllowChangeColor = False
        Me.WinTextBoxCoordinadorSS.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxCoordinadorSS.DecimalNumber = 0.0R
        Me.WinTextBoxCoordinadorSS.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxCoordinadorSS.Location = New System.Drawing.Point(170, 135)
        Me.WinTextBoxCoordinadorSS.MaxLength = 250
        Me.WinTextBoxCoordinadorSS.Name = "WinTextBoxCoordinadorSS"
        Me.WinTextBoxCoordinadorSS.NumberOfDecimalDigits = 2
        Me.WinTextBoxCoordinadorSS.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxCoordinadorSS.Size = New System.Drawing.Size(430, 24)
        Me.WinTextBoxCoordinadorSS.StoreDecimalNumber = False
        Me.WinTextBoxCoordinadorSS.TabIndex = 17
        '
        'WinLabelAutoridadLR
        '
        Me.WinLabelAutoridadLR.AllowChangeColor = False
        Me.WinLabelAutoridadLR.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelAutoridadLR.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelAutoridadLR.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelAutoridadLR.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelAutoridadLR.Location = New System.Drawing.Point(15, 185)
        Me.WinLabelAutoridadLR.Multiline = True
        Me.WinLabelAutoridadLR.Name = "WinLabelAutoridadLR"
        Me.WinLabelAutoridadLR.ReadOnly = True
        Me.WinLabelAutoridadLR.ResourceKeyForTooltip = Nothing
        Me.WinLabelAutoridadLR.Size = New System.Drawing.Size(150, 20)
        Me.WinLabelAutoridadLR.TabIndex = 18
        Me.WinLabelAutoridadLR.TabStop = False
        Me.WinLabelAutoridadLR.Text = "Autoridad Lab. Rec.:"
        '
        'WinLabelDireccionF
        '
        Me.WinLabelDireccionF.AllowChangeColor = False
        Me.WinLabelDireccionF.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelDireccionF.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelDireccionF.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelDireccionF.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelDireccionF.Location = New System.Drawing.Point(15, 210)
        Me.WinLabelDireccionF.Multiline = True
        Me.WinLabelDireccionF.Name = "WinLabelDireccionF"
        Me.WinLabelDireccionF.ReadOnly = True
        Me.WinLabelDireccionF.ResourceKeyForTooltip = Nothing
        Me.WinLabelDireccionF.Size = New System.Drawing.Size(150, 20)
        Me.WinLabelDireccionF.TabIndex = 20
        Me.WinLabelDireccionF.TabStop = False
        Me.WinLabelDireccionF.Text = "Dirección de obra:"
        '
        'WinTextBoxAutoridaLR
        '
        Me.WinTextBoxAutoridaLR.AllowChangeColor = False
        Me.WinTextBoxAutoridaLR.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxAutoridaLR.DecimalNumber = 0.0R
        Me.WinTextBoxAutoridaLR.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxAutoridaLR.Location = New System.Drawing.Point(170, 185)
        Me.WinTextBoxAutoridaLR.MaxLength = 250
        Me.WinTextBoxAutoridaLR.Name = "WinTextBoxAutoridaLR"
        Me.WinTextBoxAutoridaLR.NumberOfDecimalDigits = 2
        Me.WinTextBoxAutoridaLR.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxAutoridaLR.Size = New System.Drawing.Size(430, 24)
        Me.WinTextBoxAutoridaLR.StoreDecimalNumber = False
        Me.WinTextBoxAutoridaLR.TabIndex = 19
        '
        'WinTextBoxDireccionF
        '
        Me.WinTextBoxDireccionF.AllowChangeColor = False
        Me.WinTextBoxDireccionF.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxDireccionF.DecimalNumber = 0.0R
        Me.WinTextBoxDireccionF.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxDireccionF.Location = New System.Drawing.Point(170, 210)
        Me.WinTextBoxDireccionF.MaxLength = 250
        Me.WinTextBoxDireccionF.Name = "WinTextBoxDireccionF"
        Me.WinTextBoxDireccionF.NumberOfDecimalDigits = 2
        Me.WinTextBoxDireccionF.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxDireccionF.Size = New System.Drawing.Size(430, 24)
        Me.WinTextBoxDireccionF.StoreDecimalNumber = False
        Me.WinTextBoxDireccionF.TabIndex = 21
        '
        'WinLabelConstructor
        '
        Me.WinLabelConstructor.AllowChangeColor = False
        Me.WinLabelConstructor.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelConstructor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelConstructor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelConstructor.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelConstructor.Location = New System.Drawing.Point(15, 235)
        Me.WinLabelConstructor.Multiline = True
        Me.WinLabelConstructor.Name = "WinLabelConstructor"
        Me.WinLabelConstructor.ReadOnly = True
        Me.WinLabelConstructor.ResourceKeyForTooltip = Nothing
        Me.WinLabelConstructor.Size = New System.Drawing.Size(150, 20)
        Me.WinLabelConstructor.TabIndex = 22
        Me.WinLabelConstructor.TabStop = False
        Me.WinLabelConstructor.Text = "Constructor:"
        '
        'WinTextBoxConstructor
        '
        Me.WinTextBoxConstructor.AllowChangeColor = False
        Me.WinTextBoxConstructor.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxConstructor.DecimalNumber = 0.0R
        Me.WinTextBoxConstructor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxConstructor.Location = New System.Drawing.Point(170, 235)
        Me.WinTextBoxConstructor.MaxLength = 250
        Me.WinTextBoxConstructor.Name = "WinTextBoxConstructor"
        Me.WinTextBoxConstructor.NumberOfDecimalDigits = 2
        Me.WinTextBoxConstructor.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxConstructor.Size = New System.Drawing.Size(430, 24)
        Me.WinTextBoxConstructor.StoreDecimalNumber = False
        Me.WinTextBoxConstructor.TabIndex = 23
        '
        'WinLabelPropiedad
        '
        Me.WinLabelPropiedad.AllowChangeColor = False
        Me.WinLabelPropiedad.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelPropiedad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelPropiedad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelPropiedad.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelPropiedad.Location = New System.Drawing.Point(15, 260)
        Me.WinLabelPropiedad.Multiline = True
        Me.WinLabelPropiedad.Name = "WinLabelPropiedad"
        Me.WinLabelPropiedad.ReadOnly = True
        Me.WinLabelPropiedad.ResourceKeyForTooltip = Nothing
        Me.WinLabelPropiedad.Size = New System.Drawing.Size(150, 20)
        Me.WinLabelPropiedad.TabIndex = 24
        Me.WinLabelPropiedad.TabStop = False
        Me.WinLabelPropiedad.Text = "Propiedad:"
        '
        'WinLabelOficina
        '
        Me.WinLabelOficina.AllowChangeColor = False
        Me.WinLabelOficina.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelOficina.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelOficina.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelOficina.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelOficina.Location = New System.Drawing.Point(15, 375)
        Me.WinLabelOficina.Multiline = True
        Me.WinLabelOficina.Name = "WinLabelOficina"
        Me.WinLabelOficina.ReadOnly = True
        Me.WinLabelOficina.ResourceKeyForTooltip = Nothing
        Me.WinLabelOficina.Size = New System.Drawing.Size(150, 20)
        Me.WinLabelOficina.TabIndex = 26
        Me.WinLabelOficina.TabStop = False
        Me.WinLabelOficina.Text = "Oficina supervisión:"
        '
        'WinTextBoxPropiedad
        '
        Me.WinTextBoxPropiedad.AllowChangeColor = False
        Me.WinTextBoxPropiedad.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxPropiedad.DecimalNumber = 0.0R
        Me.WinTextBoxPropiedad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxPropiedad.Location = New System.Drawing.Point(170, 260)
        Me.WinTextBoxPropiedad.MaxLength = 250
        Me.WinTextBoxPropiedad.Name = "WinTextBoxPropiedad"
        Me.WinTextBoxPropiedad.NumberOfDecimalDigits = 2
        Me.WinTextBoxPropiedad.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxPropiedad.Size = New System.Drawing.Size(430, 24)
        Me.WinTextBoxPropiedad.StoreDecimalNumber = False
        Me.WinTextBoxPropiedad.TabIndex = 25
        '
        'WinTextBoxOficinaSP
        '
        Me.WinTextBoxOficinaSP.AllowChangeColor = False
        Me.WinTextBoxOficinaSP.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxOficinaSP.DecimalNumber = 0.0R
        Me.WinTextBoxOficinaSP.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxOficinaSP.Location = New System.Drawing.Point(170, 375)
        Me.WinTextBoxOficinaSP.MaxLength = 250
        Me.WinTextBoxOficinaSP.Name = "WinTextBoxOficinaSP"
        Me.WinTextBoxOficinaSP.NumberOfDecimalDigits = 2
        Me.WinTextBoxOficinaSP.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxOficinaSP.Size = New System.Drawing.Size(430, 24)
        Me.WinTextBoxOficinaSP.StoreDecimalNumber = False
        Me.WinTextBoxOficinaSP.TabIndex = 27
        '
        'WinButtonGuardar
        '
        Me.WinButtonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonGuardar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinButtonGuardar.Location = New System.Drawing.Point(300, 440)
        Me.WinButtonGuardar.Name = "WinButtonGuardar"
        Me.WinButtonGuardar.ResourceKeyForBgImage = Nothing
        Me.WinButtonGuardar.ResourceKeyForTooltip = Nothing
        Me.WinButtonGuardar.Size = New System.Drawing.Size(145, 20)
        Me.WinButtonGuardar.TabIndex = 29
        Me.WinButtonGuardar.Text = "Guardar"
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(455, 440)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(145, 20)
        Me.WinButtonCancelar.TabIndex = 30
        Me.WinButtonCancelar.Text = "Cancelar"
        '
        'WinDateTimePickerFecha
        '
        Me.WinDateTimePickerFecha.AllowChangeColor = False
        Me.WinDateTimePickerFecha.BackColor = System.Drawing.Color.FromArgb(252, 221, 180)
        Me.WinDateTimePickerFecha.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinDateTimePickerFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFecha.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.WinDateTimePickerFecha.Location = New System.Drawing.Point(480, 300)
        Me.WinDateTimePickerFecha.Name = "WinDateTimePickerFecha"
        Me.WinDateTimePickerFecha.ShowCheckBox = True
        Me.WinDateTimePickerFecha.Size = New System.Drawing.Size(120, 24)
        Me.WinDateTimePickerFecha.TabIndex = 3
        '
        'WinDateTimePickerPresentacion
        '
        Me.WinDateTimePickerPresentacion.AllowChangeColor = False
        Me.WinDateTimePickerPresentacion.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.WinDateTimePickerPresentacion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerPresentacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerPresentacion.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.WinDateTimePickerPresentacion.Location = New System.Drawing.Point(170, 160)
        Me.WinDateTimePickerPresentacion.Name = "WinDateTimePickerPresentacion"
        Me.WinDateTimePickerPresentacion.ShowCheckBox = True
        Me.WinDateTimePickerPresentacion.Size = New System.Drawing.Size(110, 24)
        Me.WinDateTimePickerPresentacion.TabIndex = 7
        '
        'WinDateTimePickerAprobacion
        '
        Me.WinDateTimePickerAprobacion.AllowChangeColor = False
        Me.WinDateTimePickerAprobacion.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.WinDateTimePickerAprobacion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerAprobacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerAprobacion.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.WinDateTimePickerAprobacion.Location = New System.Drawing.Point(445, 160)
        Me.WinDateTimePickerAprobacion.Name = "WinDateTimePickerAprobacion"
        Me.WinDateTimePickerAprobacion.ShowCheckBox = True
        Me.WinDateTimePickerAprobacion.Size = New System.Drawing.Size(110, 24)
        Me.WinDateTimePickerAprobacion.TabIndex = 9
        '
        'RecordNavigationControlIncidencias
        '
        Me.RecordNavigationControlIncidencias.AllowAddNew = False
        Me.RecordNavigationControlIncidencias.BackColor = System.Drawing.Color.FromArgb(162, 183, 201)
        Me.RecordNavigationControlIncidencias.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RecordNavigationControlIncidencias.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RecordNavigationControlIncidencias.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.RecordNavigationControlIncidencias.Location = New System.Drawing.Point(39, 4)
        Me.RecordNavigationControlIncidencias.MaxRecord = 1000
        Me.RecordNavigationControlIncidencias.Name = "RecordNavigationControlIncidencias"
        Me.RecordNavigationControlIncidencias.NavigationBarBackColor = System.Drawing.Color.FromArgb(162, 183, 201)
        Me.RecordNavigationControlIncidencias.ShowToolTips = True
        Me.RecordNavigationControlIncidencias.Size = New System.Drawing.Size(230, 17)
        Me.RecordNavigationControlIncidencias.SplitBars = Syncfusion.Windows.Forms.DynamicSplitBars.None
        Me.RecordNavigationControlIncidencias.TabIndex = 0
        Me.RecordNavigationControlIncidencias.Text = "RecordNavigationControlIncidencias"
        Me.RecordNavigationControlIncidencias.ThemesEnabled = True
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.RecordNavigationControlIncidencias)
        Me.WinRoundPanel1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(300, 410)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(300, 25)
        Me.WinRoundPanel1.TabIndex = 28
        '
        'PrintPreviewDialog1
        '
        Me.PrintPreviewDialog1.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialog1.Enabled = True
        Me.PrintPreviewDialog1.Icon = CType(resources.GetObject("PrintPreviewDialog1.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialog1.Name = "PrintPreviewDialog1"
        Me.PrintPreviewDialog1.Visible = False
        '
        'WinLabelSituacion
        '
        Me.WinLabelSituacion.AllowChangeColor = False
        Me.WinLabelSituacion.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelSituacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelSituacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelSituacion.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelSituacion.Location = New System.Drawing.Point(15, 50)
        Me.WinLabelSituacion.Multiline = True
        Me.WinLabelSituacion.Name = "WinLabelSituacion"
        Me.WinLabelSituacion.ReadOnly = True
        Me.WinLabelSituacion.ResourceKeyForTooltip = Nothing
        Me.WinLabelSituacion.Size = New System.Drawing.Size(75, 20)
        Me.WinLabelSituacion.TabIndex = 31
        Me.WinLabelSituacion.TabStop = False
        Me.WinLabelSituacion.Text = "Situación:"
        '
        'WinLabelMunicipio
        '
        Me.WinLabelMunicipio.AllowChangeColor = False
        Me.WinLabelMunicipio.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelMunicipio.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelMunicipio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelMunicipio.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelMunicipio.Location = New System.Drawing.Point(15, 75)
        Me.WinLabelMunicipio.Multiline = True
        Me.WinLabelMunicipio.Name = "WinLabelMunicipio"
        Me.WinLabelMunicipio.ReadOnly = True
        Me.WinLabelMunicipio.ResourceKeyForTooltip = Nothing
        Me.WinLabelMunicipio.Size = New System.Drawing.Size(75, 20)
        Me.WinLabelMunicipio.TabIndex = 33
        Me.WinLabelMunicipio.TabStop = False
        Me.WinLabelMunicipio.Text = "Municipio:"
        '
        'WinLabelExpediente
        '
        Me.WinLabelExpediente.AllowChangeColor = False
        Me.WinLabelExpediente.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelExpediente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelExpediente.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelExpediente.Location = New System.Drawing.Point(250, 300)
        Me.WinLabelExpediente.Multiline = True
        Me.WinLabelExpediente.Name = "WinLabelExpediente"
        Me.WinLabelExpediente.ReadOnly = True
        Me.WinLabelExpediente.ResourceKeyForTooltip = Nothing
        Me.WinLabelExpediente.Size = New System.Drawing.Size(75, 20)
        Me.WinLabelExpediente.TabIndex = 35
        Me.WinLabelExpediente.TabStop = False
        Me.WinLabelExpediente.Text = "Expediente:"
        '
        'WinLabelSituacionDato
        '
        Me.WinLabelSituacionDato.AllowChangeColor = False
        Me.WinLabelSituacionDato.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelSituacionDato.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelSituacionDato.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelSituacionDato.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelSituacionDato.Location = New System.Drawing.Point(95, 50)
        Me.WinLabelSituacionDato.Multiline = True
        Me.WinLabelSituacionDato.Name = "WinLabelSituacionDato"
        Me.WinLabelSituacionDato.ReadOnly = True
        Me.WinLabelSituacionDato.ResourceKeyForTooltip = Nothing
        Me.WinLabelSituacionDato.Size = New System.Drawing.Size(500, 20)
        Me.WinLabelSituacionDato.TabIndex = 37
        Me.WinLabelSituacionDato.TabStop = False
        '
        'WinLabelMunicipioDato
        '
        Me.WinLabelMunicipioDato.AllowChangeColor = False
        Me.WinLabelMunicipioDato.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelMunicipioDato.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelMunicipioDato.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelMunicipioDato.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelMunicipioDato.Location = New System.Drawing.Point(95, 75)
        Me.WinLabelMunicipioDato.Multiline = True
        Me.WinLabelMunicipioDato.Name = "WinLabelMunicipioDato"
        Me.WinLabelMunicipioDato.ReadOnly = True
        Me.WinLabelMunicipioDato.ResourceKeyForTooltip = Nothing
        Me.WinLabelMunicipioDato.Size = New System.Drawing.Size(500, 20)
        Me.WinLabelMunicipioDato.TabIndex = 38
        Me.WinLabelMunicipioDato.TabStop = False
        '
        'WinLabelExpedienteDato
        '
        Me.WinLabelExpedienteDato.AllowChangeColor = False
        Me.WinLabelExpedienteDato.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelExpedienteDato.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelExpedienteDato.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelExpedienteDato.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelExpedienteDato.Location = New System.Drawing.Point(330, 300)
        Me.WinLabelExpedienteDato.Multiline = True
        Me.WinLabelExpedienteDato.Name = "WinLabelExpedienteDato"
        Me.WinLabelExpedienteDato.ReadOnly = True
        Me.WinLabelExpedienteDato.ResourceKeyForTooltip = Nothing
        Me.WinLabelExpedienteDato.Size = New System.Drawing.Size(80, 20)
        Me.WinLabelExpedienteDato.TabIndex = 39
        Me.WinLabelExpedienteDato.TabStop = False
        '
        'checkBoxImpreso
        '
        Me.checkBoxImpreso.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxImpreso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkBoxImpreso.Location = New System.Drawing.Point(170, 410)
        Me.checkBoxImpreso.Name = "checkBoxImpreso"
        Me.checkBoxImpreso.ResourceKeyForTooltip = Nothing
        Me.checkBoxImpreso.Size = New System.Drawing.Size(100, 32)
        Me.checkBoxImpreso.TabIndex = 43
        Me.checkBoxImpreso.Text = "Impreso"
        '
        'FormLibroDeIncidencias
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(637, 526)
        Me.Controls.Add(Me.checkBoxImpreso)
        Me.Controls.Add(Me.WinLabelExpedienteDato)
        Me.Controls.Add(Me.WinLabelMunicipioDato)
        Me.Controls.Add(Me.WinLabelSituacionDato)
        Me.Controls.Add(Me.WinLabelExpediente)
        Me.Controls.Add(Me.WinLabelMunicipio)
        Me.Controls.Add(Me.WinLabelSituacion)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.WinDateTimePickerAprobacion)
        Me.Controls.Add(Me.WinDateTimePickerPresentacion)
        Me.Controls.Add(Me.WinDateTimePickerFecha)
        Me.Controls.Add(Me.WinButtonCancelar)
        Me.Controls.Add(Me.WinButtonGuardar)
        Me.Controls.Add(Me.WinTextBoxOficinaSP)
        Me.Controls.Add(Me.WinTextBoxPropiedad)
        Me.Controls.Add(Me.WinLabelOficina)
        Me.Controls.Add(Me.WinLabelPropiedad)
        Me.Controls.Add(Me.WinTextBoxConstructor)
        Me.Controls.Add(Me.WinLabelConstructor)
        Me.Controls.Add(Me.WinTextBoxDireccionF)
        Me.Controls.Add(Me.WinTextBoxAutoridaLR)
        Me.Controls.Add(Me.WinLabelDireccionF)
        Me.Controls.Add(Me.WinLabelAutoridadLR)
        Me.Controls.Add(Me.WinTextBoxCoordinadorSS)
        Me.Controls.Add(Me.WinLabelCoordinadorSS)
        Me.Controls.Add(Me.WinTextBoxDelegacion)
        Me.Controls.Add(Me.WinTextBoxColegio)
        Me.Controls.Add(Me.WinLabelColegio)
        Me.Controls.Add(Me.WinLabelFecha)
        Me.Controls.Add(Me.WinTextBoxNumero)
        Me.Controls.Add(Me.WinLabelNumero)
        Me.Controls.Add(Me.WinLabelFAprobacion)
        Me.Controls.Add(Me.WinLabelFPrestacion)
        Me.Controls.Add(Me.WinTextBoxAutorPlanSeguridad)
        Me.Controls.Add(Me.WinLabelAutorPlanSeguridad)
        Me.Controls.Add(Me.WinTextBoxTitulo)
        Me.Controls.Add(Me.WinLabelTitulo)
        Me.Name = "FormLibroDeIncidencias"
        Me.Text = "FormLibroDeIncidencias"
        Me.Controls.SetChildIndex(Me.WinLabelTitulo, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxTitulo, 0)
        Me.Controls.SetChildIndex(Me.WinLabelAutorPlanSeguridad, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxAutorPlanSeguridad, 0)
        Me.Controls.SetChildIndex(Me.WinLabelFPrestacion, 0)
        Me.Controls.SetChildIndex(Me.WinLabelFAprobacion, 0)
        Me.Controls.SetChildIndex(Me.WinLabelNumero, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxNumero, 0)
        Me.Controls.SetChildIndex(Me.WinLabelFecha, 0)
        Me.Controls.SetChildIndex(Me.WinLabelColegio, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxColegio, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxDelegacion, 0)
        Me.Controls.SetChildIndex(Me.WinLabelCoordinadorSS, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxCoordinadorSS, 0)
        Me.Controls.SetChildIndex(Me.WinLabelAutoridadLR, 0)
        Me.Controls.SetChildIndex(Me.WinLabelDireccionF, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxAutoridaLR, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxDireccionF, 0)
        Me.Controls.SetChildIndex(Me.WinLabelConstructor, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxConstructor, 0)
        Me.Controls.SetChildIndex(Me.WinLabelPropiedad, 0)
        Me.Controls.SetChildIndex(Me.WinLabelOficina, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxPropiedad, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxOficinaSP, 0)
        Me.Controls.SetChildIndex(Me.WinButtonGuardar, 0)
        Me.Controls.SetChildIndex(Me.WinButtonCancelar, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFecha, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerPresentacion, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerAprobacion, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.WinLabelSituacion, 0)
        Me.Controls.SetChildIndex(Me.WinLabelMunicipio, 0)
        Me.Controls.SetChildIndex(Me.WinLabelExpediente, 0)
        Me.Controls.SetChildIndex(Me.WinLabelSituacionDato, 0)
        Me.Controls.SetChildIndex(Me.WinLabelMunicipioDato, 0)
        Me.Controls.SetChildIndex(Me.WinLabelExpedienteDato, 0)
        Me.Controls.SetChildIndex(Me.checkBoxImpreso, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
