Partial Class FormFichaOficinaBanco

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

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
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
    Friend WithEvents WinTextBoxCodigo As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelCodigo As Gui.Forms.WinLabel
    Public WithEvents textBanco As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelBanco As Gui.Forms.WinLabel
#End Region

#Region "Código para el control del formulario"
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
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo()
        Me.WinButtonCancelar = New Gui.Forms.WinButton()
        Me.WinButtonAceptar = New Gui.Forms.WinButton()
        Me.WinGroupBoxDatos = New Gui.Forms.WinGroupBox()
        Me.WinTextBoxObservaciones = New Gui.Forms.WinTextBox()
        Me.WinLabelObservaciones = New Gui.Forms.WinLabel()
        Me.WinTextBoxNombre = New Gui.Forms.WinTextBox()
        Me.WinTextBoxNIF = New Gui.Forms.WinTextBox()
        Me.WinLabelNombre = New Gui.Forms.WinLabel()
        Me.WinLabelNIF = New Gui.Forms.WinLabel()
        Me.WinTextBoxCodigo = New Gui.Forms.WinTextBox()
        Me.WinLabelCodigo = New Gui.Forms.WinLabel()
        Me.TablesManager1 = New Generic.DataManager.Client.TablesManager(Me.components)
        Me.textBanco = New Gui.Forms.WinTextBox()
        Me.WinLabelBanco = New Gui.Forms.WinLabel()
        Me.WinGroupBoxDirTelMails.SuspendLayout()
        Me.WinRoundPanel1.SuspendLayout()
        Me.WinGroupBoxDatos.SuspendLayout()
        Me.SuspendLayout()
        '
        'WinGroupBoxDirTelMails
        '
        Me.WinGroupBoxDirTelMails.Controls.Add(Me.WinListViewMails)
        Me.WinGroupBoxDirTelMails.Controls.Add(Me.WinListViewTelefonos)
        Me.WinGroupBoxDirTelMails.Controls.Add(Me.WinListViewDomicilios)
        Me.WinGroupBoxDirTelMails.Controls.Add(Me.WinLabelMails)
        Me.WinGroupBoxDirTelMails.Controls.Add(Me.WinLabelTelefonos)
        Me.WinGroupBoxDirTelMails.Controls.Add(Me.WinLabelDirecciones)
        Me.WinGroupBoxDirTelMails.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinGroupBoxDirTelMails.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinGroupBoxDirTelMails.Location = New System.Drawing.Point(16, 272)
        Me.WinGroupBoxDirTelMails.Name = "WinGroupBoxDirTelMails"
        Me.WinGroupBoxDirTelMails.Size = New System.Drawing.Size(614, 224)
        Me.WinGroupBoxDirTelMails.TabIndex = 9
        Me.WinGroupBoxDirTelMails.TabStop = False
        Me.WinGroupBoxDirTelMails.text = "Direcciones, teléfonos, mails "
        '
        'WinListViewMails
        '
        Me.WinListViewMails.AllowColumnReorder = True
        Me.WinListViewMails.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinListViewMails.FullRowSelect = True
        Me.WinListViewMails.Location = New System.Drawing.Point(315, 152)
        Me.WinListViewMails.Name = "WinListViewMails"
        Me.WinListViewMails.ResourceKeyForToolTip = Nothing
        Me.WinListViewMails.ShowHandCursor = False
        Me.WinListViewMails.Size = New System.Drawing.Size(290, 60)
        Me.WinListViewMails.TabIndex = 8
        Me.WinListViewMails.View = System.Windows.Forms.View.Details
        '
        'WinListViewTelefonos
        '
        Me.WinListViewTelefonos.AllowColumnReorder = True
        Me.WinListViewTelefonos.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinListViewTelefonos.FullRowSelect = True
        Me.WinListViewTelefonos.Location = New System.Drawing.Point(15, 152)
        Me.WinListViewTelefonos.Name = "WinListViewTelefonos"
        Me.WinListViewTelefonos.ResourceKeyForToolTip = Nothing
        Me.WinListViewTelefonos.ShowHandCursor = False
        Me.WinListViewTelefonos.Size = New System.Drawing.Size(290, 60)
        Me.WinListViewTelefonos.TabIndex = 7
        Me.WinListViewTelefonos.View = System.Windows.Forms.View.Details
        '
        'WinListViewDomicilios
        '
        Me.WinListViewDomicilios.AllowColumnReorder = True
        Me.WinListViewDomicilios.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinListViewDomicilios.FullRowSelect = True
        Me.WinListViewDomicilios.Location = New System.Drawing.Point(15, 42)
        Me.WinListViewDomicilios.Name = "WinListViewDomicilios"
        Me.WinListViewDomicilios.ResourceKeyForToolTip = Nothing
        Me.WinListViewDomicilios.ShowHandCursor = False
        Me.WinListViewDomicilios.Size = New System.Drawing.Size(590, 86)
        Me.WinListViewDomicilios.TabIndex = 6
        Me.WinListViewDomicilios.View = System.Windows.Forms.View.Details
        '
        'WinLabelMails
        '
        Me.WinLabelMails.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.WinLabelMails.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelMails.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinLabelMails.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelMails.Location = New System.Drawing.Point(320, 136)
        Me.WinLabelMails.Multiline = True
        Me.WinLabelMails.Name = "WinLabelMails"
        Me.WinLabelMails.ReadOnly = True
        Me.WinLabelMails.ResourceKeyForTooltip = Nothing
        Me.WinLabelMails.Size = New System.Drawing.Size(253, 13)
        Me.WinLabelMails.TabIndex = 4
        Me.WinLabelMails.TabStop = False
        Me.WinLabelMails.Text = "Mails"
        '
        'WinLabelTelefonos
        '
        Me.WinLabelTelefonos.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.WinLabelTelefonos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTelefonos.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinLabelTelefonos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelTelefonos.Location = New System.Drawing.Point(16, 136)
        Me.WinLabelTelefonos.Multiline = True
        Me.WinLabelTelefonos.Name = "WinLabelTelefonos"
        Me.WinLabelTelefonos.ReadOnly = True
        Me.WinLabelTelefonos.ResourceKeyForTooltip = Nothing
        Me.WinLabelTelefonos.Size = New System.Drawing.Size(51, 13)
        Me.WinLabelTelefonos.TabIndex = 2
        Me.WinLabelTelefonos.TabStop = False
        Me.WinLabelTelefonos.Text = "Telefonos"
        '
        'WinLabelDirecciones
        '
        Me.WinLabelDirecciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.WinLabelDirecciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelDirecciones.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinLabelDirecciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelDirecciones.Location = New System.Drawing.Point(13, 25)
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
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonAceptar)
        Me.WinRoundPanel1.Enabled = False
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(416, 224)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(210, 40)
        Me.WinRoundPanel1.TabIndex = 8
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
        Me.WinGroupBoxDatos.Controls.Add(Me.WinTextBoxObservaciones)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinLabelObservaciones)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinTextBoxNombre)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinTextBoxNIF)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinLabelNombre)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinLabelNIF)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinTextBoxCodigo)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinLabelCodigo)
        Me.WinGroupBoxDatos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinGroupBoxDatos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinGroupBoxDatos.Location = New System.Drawing.Point(16, 48)
        Me.WinGroupBoxDatos.Name = "WinGroupBoxDatos"
        Me.WinGroupBoxDatos.Size = New System.Drawing.Size(624, 168)
        Me.WinGroupBoxDatos.TabIndex = 28
        Me.WinGroupBoxDatos.TabStop = False
        Me.WinGroupBoxDatos.text = "Datos"
        '
        'WinTextBoxObservaciones
        '
        Me.WinTextBoxObservaciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinTextBoxObservaciones.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxObservaciones.DecimalNumber = 0.0R
        Me.WinTextBoxObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxObservaciones.Location = New System.Drawing.Point(128, 104)
        Me.WinTextBoxObservaciones.Multiline = True
        Me.WinTextBoxObservaciones.Name = "WinTextBoxObservaciones"
        Me.WinTextBoxObservaciones.NumberOfDecimalDigits = 2
        Me.WinTextBoxObservaciones.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxObservaciones.Size = New System.Drawing.Size(216, 50)
        Me.WinTextBoxObservaciones.StoreDecimalNumber = False
        Me.WinTextBoxObservaciones.TabIndex = 3
        Me.WinTextBoxObservaciones.Text = ""
        '
        'WinLabelObservaciones
        '
        Me.WinLabelObservaciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.WinLabelObservaciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelObservaciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelObservaciones.Location = New System.Drawing.Point(14, 104)
        Me.WinLabelObservaciones.Multiline = True
        Me.WinLabelObservaciones.Name = "WinLabelObservaciones"
        Me.WinLabelObservaciones.ReadOnly = True
        Me.WinLabelObservaciones.ResourceKeyForTooltip = Nothing
        Me.WinLabelObservaciones.Size = New System.Drawing.Size(116, 17)
        Me.WinLabelObservaciones.TabIndex = 32
        Me.WinLabelObservaciones.TabStop = False
        Me.WinLabelObservaciones.Text = "Observaciones:"
        '
        'WinTextBoxNombre
        '
        Me.WinTextBoxNombre.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.WinTextBoxNombre.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinTextBoxNombre.DecimalNumber = 0.0R
        Me.WinTextBoxNombre.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNombre.Location = New System.Drawing.Point(128, 44)
        Me.WinTextBoxNombre.Name = "WinTextBoxNombre"
        Me.WinTextBoxNombre.NumberOfDecimalDigits = 2
        Me.WinTextBoxNombre.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNombre.Size = New System.Drawing.Size(485, 24)
        Me.WinTextBoxNombre.StoreDecimalNumber = False
        Me.WinTextBoxNombre.TabIndex = 1
        Me.WinTextBoxNombre.Text = ""
        '
        'WinTextBoxNIF
        '
        Me.WinTextBoxNIF.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.WinTextBoxNIF.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinTextBoxNIF.DecimalNumber = 0.0R
        Me.WinTextBoxNIF.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNIF.Location = New System.Drawing.Point(128, 17)
        Me.WinTextBoxNIF.Name = "WinTextBoxNIF"
        Me.WinTextBoxNIF.NumberOfDecimalDigits = 2
        Me.WinTextBoxNIF.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNIF.Size = New System.Drawing.Size(216, 24)
        Me.WinTextBoxNIF.StoreDecimalNumber = False
        Me.WinTextBoxNIF.TabIndex = 0
        Me.WinTextBoxNIF.Text = ""
        '
        'WinLabelNombre
        '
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
        'WinTextBoxCodigo
        '
        Me.WinTextBoxCodigo.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.WinTextBoxCodigo.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinTextBoxCodigo.DecimalNumber = 0.0R
        Me.WinTextBoxCodigo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxCodigo.Location = New System.Drawing.Point(128, 72)
        Me.WinTextBoxCodigo.MaxLength = 4
        Me.WinTextBoxCodigo.Name = "WinTextBoxCodigo"
        Me.WinTextBoxCodigo.NumberOfDecimalDigits = 0
        Me.WinTextBoxCodigo.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxCodigo.Size = New System.Drawing.Size(216, 24)
        Me.WinTextBoxCodigo.StoreDecimalNumber = False
        Me.WinTextBoxCodigo.TabIndex = 2
        Me.WinTextBoxCodigo.Text = ""
        '
        'WinLabelCodigo
        '
        Me.WinLabelCodigo.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.WinLabelCodigo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelCodigo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelCodigo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelCodigo.Location = New System.Drawing.Point(16, 72)
        Me.WinLabelCodigo.Multiline = True
        Me.WinLabelCodigo.Name = "WinLabelCodigo"
        Me.WinLabelCodigo.ReadOnly = True
        Me.WinLabelCodigo.ResourceKeyForTooltip = Nothing
        Me.WinLabelCodigo.Size = New System.Drawing.Size(48, 15)
        Me.WinLabelCodigo.TabIndex = 3
        Me.WinLabelCodigo.TabStop = False
        Me.WinLabelCodigo.Text = "Código:"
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
        'textBanco
        '
        Me.textBanco.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textBanco.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBanco.DecimalNumber = 0.0R
        Me.textBanco.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBanco.Location = New System.Drawing.Point(144, 16)
        Me.textBanco.Name = "textBanco"
        Me.textBanco.NumberOfDecimalDigits = 2
        Me.textBanco.ResourceKeyForTooltip = Nothing
        Me.textBanco.Size = New System.Drawing.Size(216, 24)
        Me.textBanco.StoreDecimalNumber = False
        Me.textBanco.TabIndex = 29
        Me.textBanco.Text = ""
        '
        'WinLabelBanco
        '
        Me.WinLabelBanco.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelBanco.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelBanco.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelBanco.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelBanco.Location = New System.Drawing.Point(64, 16)
        Me.WinLabelBanco.Multiline = True
        Me.WinLabelBanco.Name = "WinLabelBanco"
        Me.WinLabelBanco.ReadOnly = True
        Me.WinLabelBanco.ResourceKeyForTooltip = Nothing
        Me.WinLabelBanco.Size = New System.Drawing.Size(80, 24)
        Me.WinLabelBanco.TabIndex = 31
        Me.WinLabelBanco.TabStop = False
        Me.WinLabelBanco.Text = "Banco:"
        '
        'FormFichaOficinaBanco
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(696, 573)
        Me.Controls.Add(Me.WinLabelBanco)
        Me.Controls.Add(Me.textBanco)
        Me.Controls.Add(Me.WinGroupBoxDatos)
        Me.Controls.Add(Me.WinGroupBoxDirTelMails)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Name = "FormFichaOficinaBanco"
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.WinGroupBoxDirTelMails, 0)
        Me.Controls.SetChildIndex(Me.WinGroupBoxDatos, 0)
        Me.Controls.SetChildIndex(Me.textBanco, 0)
        Me.Controls.SetChildIndex(Me.WinLabelBanco, 0)
        Me.WinGroupBoxDirTelMails.ResumeLayout(False)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.WinGroupBoxDatos.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
