Option Explicit On 

Imports Gui.Forms

Partial Class FormFichaColegio
    Inherits WinForm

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

    Private components As System.ComponentModel.IContainer

    Friend WithEvents WinGroupBoxDirTelMails As Gui.Forms.WinGroupBox
    Friend WithEvents WinListViewMails As Gui.Forms.WinListView
    Friend WithEvents WinListViewTelefonos As Gui.Forms.WinListView
    Friend WithEvents WinListViewDomicilios As Gui.Forms.WinListView
    Friend WithEvents WinLabelMails As Gui.Forms.WinLabel
    Friend WithEvents WinLabelTelefonos As Gui.Forms.WinLabel
    Friend WithEvents WinLabelDirecciones As Gui.Forms.WinLabel
    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Friend WithEvents WinTextBoxObservaciones As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelObservaciones As Gui.Forms.WinLabel
    Friend WithEvents WinTextBoxNombre As Gui.Forms.WinTextBox
    Friend WithEvents WinTextBoxNIF As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelNombre As Gui.Forms.WinLabel
    Friend WithEvents WinLabelNIF As Gui.Forms.WinLabel
    Friend WithEvents WinGroupBoxDatos As Gui.Forms.WinGroupBox
    Friend WithEvents TablesManager1 As Generic.DataManager.Client.TablesManager
    Friend WithEvents WinGroupBoxColegio As Gui.Forms.WinGroupBox
    Friend WithEvents WinTextBoxCodigo As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelCodigo As Gui.Forms.WinLabel
    Friend WithEvents WinLabelDelegaciones As Gui.Forms.WinLabel
    Public WithEvents WinListViewDelegaciones As Gui.Forms.WinListView

    'Component Designer Requires the following procedure
    'It can be modified using the Component Designer 
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.WinGroupBoxDirTelMails = New Gui.Forms.WinGroupBox()
        Me.WinListViewMails = New Gui.Forms.WinListView()
        Me.WinListViewTelefonos = New Gui.Forms.WinListView()
        Me.WinListViewDomicilios = New Gui.Forms.WinListView()
        Me.WinLabelMails = New Gui.Forms.WinLabel()
        Me.WinLabelTelefonos = New Gui.Forms.WinLabel()
        Me.WinLabelDirecciones = New Gui.Forms.WinLabel()
        Me.WinRoundPanel1 = New PanelRedondo()
        Me.WinButtonCancelar = New Gui.Forms.WinButton()
        Me.WinButtonAceptar = New Gui.Forms.WinButton()
        Me.WinGroupBoxDatos = New Gui.Forms.WinGroupBox()
        Me.WinTextBoxObservaciones = New Gui.Forms.WinTextBox()
        Me.WinLabelObservaciones = New Gui.Forms.WinLabel()
        Me.WinTextBoxNombre = New Gui.Forms.WinTextBox()
        Me.WinTextBoxNIF = New Gui.Forms.WinTextBox()
        Me.WinLabelNombre = New Gui.Forms.WinLabel()
        Me.WinLabelNIF = New Gui.Forms.WinLabel()
        Me.WinLabelCodigo = New Gui.Forms.WinLabel()
        Me.WinTextBoxCodigo = New Gui.Forms.WinTextBox()
        Me.TablesManager1 = New Generic.DataManager.Client.TablesManager(Me.components)
        Me.WinGroupBoxColegio = New Gui.Forms.WinGroupBox()
        Me.WinLabelDelegaciones = New Gui.Forms.WinLabel()
        Me.WinListViewDelegaciones = New Gui.Forms.WinListView()
        Me.WinGroupBoxDirTelMails.SuspendLayout()
        Me.WinRoundPanel1.SuspendLayout()
        Me.WinGroupBoxDatos.SuspendLayout()
        Me.WinGroupBoxColegio.SuspendLayout()
        Me.SuspendLayout()
        '
        'WinGroupBoxDirTelMails
        '
        Me.WinGroupBoxDirTelMails.AllowChangeColor = False
        Me.WinGroupBoxDirTelMails.Controls.Add(Me.WinListViewMails)
        Me.WinGroupBoxDirTelMails.Controls.Add(Me.WinListViewTelefonos)
        Me.WinGroupBoxDirTelMails.Controls.Add(Me.WinListViewDomicilios)
        Me.WinGroupBoxDirTelMails.Controls.Add(Me.WinLabelMails)
        Me.WinGroupBoxDirTelMails.Controls.Add(Me.WinLabelTelefonos)
        Me.WinGroupBoxDirTelMails.Controls.Add(Me.WinLabelDirecciones)
        Me.WinGroupBoxDirTelMails.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinGroupBoxDirTelMails.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinGroupBoxDirTelMails.Location = New System.Drawing.Point(16, 400)
        Me.WinGroupBoxDirTelMails.Name = "WinGroupBoxDirTelMails"
        Me.WinGroupBoxDirTelMails.Size = New System.Drawing.Size(650, 208)
        Me.WinGroupBoxDirTelMails.TabIndex = 9
        Me.WinGroupBoxDirTelMails.TabStop = False
        Me.WinGroupBoxDirTelMails.text = "Direcciones, teléfonos, mails "
        '
        'WinListViewMails
        '
        Me.WinListViewMails.AllowColumnReorder = True
        Me.WinListViewMails.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinListViewMails.FullRowSelect = True
        Me.WinListViewMails.Location = New System.Drawing.Point(328, 128)
        Me.WinListViewMails.Name = "WinListViewMails"
        Me.WinListViewMails.ResourceKeyForToolTip = Nothing
        Me.WinListViewMails.ShowHandCursor = False
        Me.WinListViewMails.Size = New System.Drawing.Size(312, 72)
        Me.WinListViewMails.TabIndex = 9
        Me.WinListViewMails.View = System.Windows.Forms.View.Details
        '
        'WinListViewTelefonos
        '
        Me.WinListViewTelefonos.AllowColumnReorder = True
        Me.WinListViewTelefonos.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinListViewTelefonos.FullRowSelect = True
        Me.WinListViewTelefonos.Location = New System.Drawing.Point(8, 128)
        Me.WinListViewTelefonos.Name = "WinListViewTelefonos"
        Me.WinListViewTelefonos.ResourceKeyForToolTip = Nothing
        Me.WinListViewTelefonos.ShowHandCursor = False
        Me.WinListViewTelefonos.Size = New System.Drawing.Size(312, 72)
        Me.WinListViewTelefonos.TabIndex = 8
        Me.WinListViewTelefonos.View = System.Windows.Forms.View.Details
        '
        'WinListViewDomicilios
        '
        Me.WinListViewDomicilios.AllowColumnReorder = True
        Me.WinListViewDomicilios.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinListViewDomicilios.FullRowSelect = True
        Me.WinListViewDomicilios.Location = New System.Drawing.Point(8, 32)
        Me.WinListViewDomicilios.Name = "WinListViewDomicilios"
        Me.WinListViewDomicilios.ResourceKeyForToolTip = Nothing
        Me.WinListViewDomicilios.ShowHandCursor = False
        Me.WinListViewDomicilios.Size = New System.Drawing.Size(632, 72)
        Me.WinListViewDomicilios.TabIndex = 7
        Me.WinListViewDomicilios.View = System.Windows.Forms.View.Details
        '
        'WinLabelMails
        '
        Me.WinLabelMails.AllowChangeColor = False
        Me.WinLabelMails.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.WinLabelMails.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelMails.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinLabelMails.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelMails.Location = New System.Drawing.Point(328, 112)
        Me.WinLabelMails.Multiline = True
        Me.WinLabelMails.Name = "WinLabelMails"
        Me.WinLabelMails.ReadOnly = True
        Me.WinLabelMails.ResourceKeyForTooltip = Nothing
        Me.WinLabelMails.Size = New System.Drawing.Size(240, 16)
        Me.WinLabelMails.TabIndex = 4
        Me.WinLabelMails.TabStop = False
        Me.WinLabelMails.Text = "Mails"
        '
        'WinLabelTelefonos
        '
        Me.WinLabelTelefonos.AllowChangeColor = False
        Me.WinLabelTelefonos.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.WinLabelTelefonos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTelefonos.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinLabelTelefonos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelTelefonos.Location = New System.Drawing.Point(8, 112)
        Me.WinLabelTelefonos.Multiline = True
        Me.WinLabelTelefonos.Name = "WinLabelTelefonos"
        Me.WinLabelTelefonos.ReadOnly = True
        Me.WinLabelTelefonos.ResourceKeyForTooltip = Nothing
        Me.WinLabelTelefonos.Size = New System.Drawing.Size(51, 16)
        Me.WinLabelTelefonos.TabIndex = 2
        Me.WinLabelTelefonos.TabStop = False
        Me.WinLabelTelefonos.Text = "Telefonos"
        '
        'WinLabelDirecciones
        '
        Me.WinLabelDirecciones.AllowChangeColor = False
        Me.WinLabelDirecciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.WinLabelDirecciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelDirecciones.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinLabelDirecciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelDirecciones.Location = New System.Drawing.Point(13, 16)
        Me.WinLabelDirecciones.Multiline = True
        Me.WinLabelDirecciones.Name = "WinLabelDirecciones"
        Me.WinLabelDirecciones.ReadOnly = True
        Me.WinLabelDirecciones.ResourceKeyForTooltip = Nothing
        Me.WinLabelDirecciones.Size = New System.Drawing.Size(59, 13)
        Me.WinLabelDirecciones.TabIndex = 0
        Me.WinLabelDirecciones.TabStop = False
        Me.WinLabelDirecciones.Text = "Direcciones"
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonAceptar)
        Me.WinRoundPanel1.Enabled = False
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(448, 136)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(210, 42)
        Me.WinRoundPanel1.TabIndex = 5
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(110, 10)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(90, 22)
        Me.WinButtonCancelar.TabIndex = 5
        Me.WinButtonCancelar.Text = "Cancelar"
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(10, 10)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(90, 22)
        Me.WinButtonAceptar.TabIndex = 4
        Me.WinButtonAceptar.Text = "Aceptar"
        '
        'WinGroupBoxDatos
        '
        Me.WinGroupBoxDatos.AllowChangeColor = False
        Me.WinGroupBoxDatos.Controls.Add(Me.WinTextBoxObservaciones)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinLabelObservaciones)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinTextBoxNombre)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinTextBoxNIF)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinLabelNombre)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinLabelNIF)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinLabelCodigo)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinTextBoxCodigo)
        Me.WinGroupBoxDatos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinGroupBoxDatos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinGroupBoxDatos.Location = New System.Drawing.Point(16, 8)
        Me.WinGroupBoxDatos.Name = "WinGroupBoxDatos"
        Me.WinGroupBoxDatos.Size = New System.Drawing.Size(648, 122)
        Me.WinGroupBoxDatos.TabIndex = 28
        Me.WinGroupBoxDatos.TabStop = False
        Me.WinGroupBoxDatos.text = "Datos"
        '
        'WinTextBoxObservaciones
        '
        Me.WinTextBoxObservaciones.AllowChangeColor = False
        Me.WinTextBoxObservaciones.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxObservaciones.DecimalNumber = CType(0, Double)
        Me.WinTextBoxObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxObservaciones.Location = New System.Drawing.Point(135, 72)
        Me.WinTextBoxObservaciones.Multiline = True
        Me.WinTextBoxObservaciones.Name = "WinTextBoxObservaciones"
        Me.WinTextBoxObservaciones.NumberOfDecimalDigits = 2
        Me.WinTextBoxObservaciones.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxObservaciones.Size = New System.Drawing.Size(489, 40)
        Me.WinTextBoxObservaciones.StoreDecimalNumber = False
        Me.WinTextBoxObservaciones.TabIndex = 2
        Me.WinTextBoxObservaciones.Text = ""
        '
        'WinLabelObservaciones
        '
        Me.WinLabelObservaciones.AllowChangeColor = False
        Me.WinLabelObservaciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.WinLabelObservaciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelObservaciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelObservaciones.Location = New System.Drawing.Point(14, 72)
        Me.WinLabelObservaciones.Multiline = True
        Me.WinLabelObservaciones.Name = "WinLabelObservaciones"
        Me.WinLabelObservaciones.ReadOnly = True
        Me.WinLabelObservaciones.ResourceKeyForTooltip = Nothing
        Me.WinLabelObservaciones.Size = New System.Drawing.Size(116, 17)
        Me.WinLabelObservaciones.TabIndex = 32
        Me.WinLabelObservaciones.TabStop = False
        Me.WinLabelObservaciones.Text = "Observaciones"
        '
        'WinTextBoxNombre
        '
        Me.WinTextBoxNombre.AllowChangeColor = False
        Me.WinTextBoxNombre.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinTextBoxNombre.DecimalNumber = CType(0, Double)
        Me.WinTextBoxNombre.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNombre.Location = New System.Drawing.Point(136, 44)
        Me.WinTextBoxNombre.Name = "WinTextBoxNombre"
        Me.WinTextBoxNombre.NumberOfDecimalDigits = 2
        Me.WinTextBoxNombre.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNombre.Size = New System.Drawing.Size(488, 24)
        Me.WinTextBoxNombre.StoreDecimalNumber = False
        Me.WinTextBoxNombre.TabIndex = 1
        Me.WinTextBoxNombre.Text = ""
        '
        'WinTextBoxNIF
        '
        Me.WinTextBoxNIF.AllowChangeColor = False
        Me.WinTextBoxNIF.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinTextBoxNIF.DecimalNumber = CType(0, Double)
        Me.WinTextBoxNIF.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNIF.Location = New System.Drawing.Point(136, 17)
        Me.WinTextBoxNIF.Name = "WinTextBoxNIF"
        Me.WinTextBoxNIF.NumberOfDecimalDigits = 2
        Me.WinTextBoxNIF.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNIF.Size = New System.Drawing.Size(184, 24)
        Me.WinTextBoxNIF.StoreDecimalNumber = False
        Me.WinTextBoxNIF.TabIndex = 0
        Me.WinTextBoxNIF.Text = ""
        '
        'WinLabelNombre
        '
        Me.WinLabelNombre.AllowChangeColor = False
        Me.WinLabelNombre.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.WinLabelNombre.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNombre.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelNombre.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelNombre.Location = New System.Drawing.Point(14, 45)
        Me.WinLabelNombre.Multiline = True
        Me.WinLabelNombre.Name = "WinLabelNombre"
        Me.WinLabelNombre.ReadOnly = True
        Me.WinLabelNombre.ResourceKeyForTooltip = Nothing
        Me.WinLabelNombre.Size = New System.Drawing.Size(66, 16)
        Me.WinLabelNombre.TabIndex = 30
        Me.WinLabelNombre.TabStop = False
        Me.WinLabelNombre.Text = "Nombre:"
        '
        'WinLabelNIF
        '
        Me.WinLabelNIF.AllowChangeColor = False
        Me.WinLabelNIF.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.WinLabelNIF.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNIF.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelNIF.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelNIF.Location = New System.Drawing.Point(14, 20)
        Me.WinLabelNIF.Multiline = True
        Me.WinLabelNIF.Name = "WinLabelNIF"
        Me.WinLabelNIF.ReadOnly = True
        Me.WinLabelNIF.ResourceKeyForTooltip = Nothing
        Me.WinLabelNIF.Size = New System.Drawing.Size(66, 16)
        Me.WinLabelNIF.TabIndex = 28
        Me.WinLabelNIF.TabStop = False
        Me.WinLabelNIF.Text = "NIF:"
        '
        'WinLabelCodigo
        '
        Me.WinLabelCodigo.AllowChangeColor = False
        Me.WinLabelCodigo.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.WinLabelCodigo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelCodigo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelCodigo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelCodigo.Location = New System.Drawing.Point(456, 16)
        Me.WinLabelCodigo.Multiline = True
        Me.WinLabelCodigo.Name = "WinLabelCodigo"
        Me.WinLabelCodigo.ReadOnly = True
        Me.WinLabelCodigo.ResourceKeyForTooltip = Nothing
        Me.WinLabelCodigo.Size = New System.Drawing.Size(88, 20)
        Me.WinLabelCodigo.TabIndex = 3
        Me.WinLabelCodigo.TabStop = False
        Me.WinLabelCodigo.Text = "Código Colegio:"
        '
        'WinTextBoxCodigo
        '
        Me.WinTextBoxCodigo.AllowChangeColor = False
        Me.WinTextBoxCodigo.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinTextBoxCodigo.DecimalNumber = CType(0, Double)
        Me.WinTextBoxCodigo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxCodigo.Location = New System.Drawing.Point(544, 16)
        Me.WinTextBoxCodigo.MaxLength = 2
        Me.WinTextBoxCodigo.Name = "WinTextBoxCodigo"
        Me.WinTextBoxCodigo.NumberOfDecimalDigits = 2
        Me.WinTextBoxCodigo.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxCodigo.Size = New System.Drawing.Size(80, 24)
        Me.WinTextBoxCodigo.StoreDecimalNumber = False
        Me.WinTextBoxCodigo.TabIndex = 3
        Me.WinTextBoxCodigo.Text = ""
        '
        'TablesManager1
        '
        Me.TablesManager1.AuditDBValues = Nothing
        Me.TablesManager1.CheckEndDate = False
        Me.TablesManager1.DeleteRowDelegate = Nothing
        Me.TablesManager1.HasLogicDelete = False
        Me.TablesManager1.Height = 0
        Me.TablesManager1.LogicDeleteFilter = Nothing
        Me.TablesManager1.MasterTables = Nothing
        Me.TablesManager1.ResourceKeyForDateCheckError = Nothing
        Me.TablesManager1.ResourceKeyForTitle = Nothing
        Me.TablesManager1.RestoreRowDelegate = Nothing
        Me.TablesManager1.Width = 0
        '
        'WinGroupBoxColegio
        '
        Me.WinGroupBoxColegio.AllowChangeColor = False
        Me.WinGroupBoxColegio.Controls.Add(Me.WinLabelDelegaciones)
        Me.WinGroupBoxColegio.Controls.Add(Me.WinListViewDelegaciones)
        Me.WinGroupBoxColegio.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinGroupBoxColegio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinGroupBoxColegio.Location = New System.Drawing.Point(16, 184)
        Me.WinGroupBoxColegio.Name = "WinGroupBoxColegio"
        Me.WinGroupBoxColegio.Size = New System.Drawing.Size(648, 208)
        Me.WinGroupBoxColegio.TabIndex = 29
        Me.WinGroupBoxColegio.TabStop = False
        Me.WinGroupBoxColegio.text = "Código/Datos Delegaciones"
        '
        'WinLabelDelegaciones
        '
        Me.WinLabelDelegaciones.AllowChangeColor = False
        Me.WinLabelDelegaciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.WinLabelDelegaciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelDelegaciones.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelDelegaciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelDelegaciones.Location = New System.Drawing.Point(8, 16)
        Me.WinLabelDelegaciones.Multiline = True
        Me.WinLabelDelegaciones.Name = "WinLabelDelegaciones"
        Me.WinLabelDelegaciones.ReadOnly = True
        Me.WinLabelDelegaciones.ResourceKeyForTooltip = Nothing
        Me.WinLabelDelegaciones.Size = New System.Drawing.Size(80, 14)
        Me.WinLabelDelegaciones.TabIndex = 1
        Me.WinLabelDelegaciones.TabStop = False
        Me.WinLabelDelegaciones.Text = "Delegaciones"
        '
        'WinListViewDelegaciones
        '
        Me.WinListViewDelegaciones.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.WinListViewDelegaciones.AllowColumnReorder = True
        Me.WinListViewDelegaciones.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinListViewDelegaciones.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinListViewDelegaciones.FullRowSelect = True
        Me.WinListViewDelegaciones.HoverSelection = True
        Me.WinListViewDelegaciones.Location = New System.Drawing.Point(8, 32)
        Me.WinListViewDelegaciones.Name = "WinListViewDelegaciones"
        Me.WinListViewDelegaciones.ResourceKeyForToolTip = Nothing
        Me.WinListViewDelegaciones.ShowHandCursor = True
        Me.WinListViewDelegaciones.Size = New System.Drawing.Size(632, 168)
        Me.WinListViewDelegaciones.TabIndex = 6
        Me.WinListViewDelegaciones.View = System.Windows.Forms.View.Details
        '
        'FormFichaColegio
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(696, 622)
        Me.Controls.Add(Me.WinGroupBoxColegio)
        Me.Controls.Add(Me.WinGroupBoxDatos)
        Me.Controls.Add(Me.WinGroupBoxDirTelMails)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Name = "FormFichaColegio"
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.WinGroupBoxDirTelMails, 0)
        Me.Controls.SetChildIndex(Me.WinGroupBoxDatos, 0)
        Me.Controls.SetChildIndex(Me.WinGroupBoxColegio, 0)
        Me.WinGroupBoxDirTelMails.ResumeLayout(False)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.WinGroupBoxDatos.ResumeLayout(False)
        Me.WinGroupBoxColegio.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
