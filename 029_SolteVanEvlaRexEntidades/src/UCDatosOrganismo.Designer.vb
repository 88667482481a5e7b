Partial Public Class UCDatosOrganismo
    Inherits Gui.Forms.WinUserControl

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "UI"
    Private components As System.ComponentModel.IContainer

    Public WithEvents WinGroupBoxDatos As Gui.Forms.WinGroupBox
    Public WithEvents WinComboBoxTipos As Gui.Forms.WinComboBox
    Public WithEvents WinLabelTipoOrganismo As Gui.Forms.WinLabel
    Public WithEvents WinTextBoxObservaciones As Gui.Forms.WinTextBox
    Public WithEvents WinLabelObservaciones As Gui.Forms.WinLabel
    Public WithEvents WinTextBoxNombre As Gui.Forms.WinTextBox
    Public WithEvents WinTextBoxNIF As Gui.Forms.WinTextBox
    Public WithEvents WinLabelNombre As Gui.Forms.WinLabel
    Public WithEvents WinLabelNIF As Gui.Forms.WinLabel
    Public WithEvents comboNifDelegado As Gui.Forms.WinComboBox
    Public WithEvents WinLabelNifDelegado As Gui.Forms.WinLabel

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WinGroupBoxDatos = New Gui.Forms.WinGroupBox()
        Me.WinLabelNifDelegado = New Gui.Forms.WinLabel()
        Me.comboNifDelegado = New Gui.Forms.WinComboBox()
        Me.WinComboBoxTipos = New Gui.Forms.WinComboBox()
        Me.WinLabelTipoOrganismo = New Gui.Forms.WinLabel()
        Me.WinTextBoxObservaciones = New Gui.Forms.WinTextBox()
        Me.WinLabelObservaciones = New Gui.Forms.WinLabel()
        Me.WinTextBoxNombre = New Gui.Forms.WinTextBox()
        Me.WinTextBoxNIF = New Gui.Forms.WinTextBox()
        Me.WinLabelNombre = New Gui.Forms.WinLabel()
        Me.WinLabelNIF = New Gui.Forms.WinLabel()
        Me.WinGroupBoxDatos.SuspendLayout()
        Me.SuspendLayout()
        '
        'WinGroupBoxDatos
        '
        Me.WinGroupBoxDatos.AllowChangeColor = False
        Me.WinGroupBoxDatos.Controls.Add(Me.WinLabelNifDelegado)
        Me.WinGroupBoxDatos.Controls.Add(Me.comboNifDelegado)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinComboBoxTipos)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinLabelTipoOrganismo)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinTextBoxObservaciones)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinLabelObservaciones)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinTextBoxNombre)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinTextBoxNIF)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinLabelNombre)
        Me.WinGroupBoxDatos.Controls.Add(Me.WinLabelNIF)
        Me.WinGroupBoxDatos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WinGroupBoxDatos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinGroupBoxDatos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinGroupBoxDatos.Location = New System.Drawing.Point(0, 0)
        Me.WinGroupBoxDatos.Name = "WinGroupBoxDatos"
        Me.WinGroupBoxDatos.Size = New System.Drawing.Size(715, 144)
        Me.WinGroupBoxDatos.TabIndex = 29
        Me.WinGroupBoxDatos.TabStop = False
        Me.WinGroupBoxDatos.text = "Datos"
        '
        'WinLabelNifDelegado
        '
        Me.WinLabelNifDelegado.AllowChangeColor = False
        Me.WinLabelNifDelegado.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelNifDelegado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNifDelegado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelNifDelegado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelNifDelegado.Location = New System.Drawing.Point(360, 80)
        Me.WinLabelNifDelegado.Multiline = True
        Me.WinLabelNifDelegado.Name = "WinLabelNifDelegado"
        Me.WinLabelNifDelegado.ReadOnly = True
        Me.WinLabelNifDelegado.ResourceKeyForTooltip = Nothing
        Me.WinLabelNifDelegado.Size = New System.Drawing.Size(115, 24)
        Me.WinLabelNifDelegado.TabIndex = 36
        Me.WinLabelNifDelegado.TabStop = False
        Me.WinLabelNifDelegado.Text = "Organismo Padre:"
        Me.WinLabelNifDelegado.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'comboNifDelegado
        '
        Me.comboNifDelegado.AllowChangeColor = False
        Me.comboNifDelegado.AutoComplete = True
        Me.comboNifDelegado.CurrentEditionMode = Global.Gui.EditionModes.None
        Me.comboNifDelegado.DisplayMember = Nothing
        Me.comboNifDelegado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboNifDelegado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboNifDelegado.Location = New System.Drawing.Point(475, 80)
        Me.comboNifDelegado.Name = "comboNifDelegado"
        Me.comboNifDelegado.ResourceKeyForTooltip = Nothing
        Me.comboNifDelegado.Size = New System.Drawing.Size(220, 24)
        Me.comboNifDelegado.TabIndex = 35
        Me.comboNifDelegado.ValueMember = Nothing
        '
        'WinComboBoxTipos
        '
        Me.WinComboBoxTipos.AllowChangeColor = False
        Me.WinComboBoxTipos.AutoComplete = False
        Me.WinComboBoxTipos.CurrentEditionMode = Global.Gui.EditionModes.Mandatory
        Me.WinComboBoxTipos.DisplayMember = Nothing
        Me.WinComboBoxTipos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxTipos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxTipos.Location = New System.Drawing.Point(475, 16)
        Me.WinComboBoxTipos.Name = "WinComboBoxTipos"
        Me.WinComboBoxTipos.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxTipos.Size = New System.Drawing.Size(225, 24)
        Me.WinComboBoxTipos.TabIndex = 1
        Me.WinComboBoxTipos.ValueMember = Nothing
        '
        'WinLabelTipoOrganismo
        '
        Me.WinLabelTipoOrganismo.AllowChangeColor = False
        Me.WinLabelTipoOrganismo.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelTipoOrganismo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTipoOrganismo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelTipoOrganismo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelTipoOrganismo.Location = New System.Drawing.Point(370, 15)
        Me.WinLabelTipoOrganismo.Multiline = True
        Me.WinLabelTipoOrganismo.Name = "WinLabelTipoOrganismo"
        Me.WinLabelTipoOrganismo.ReadOnly = True
        Me.WinLabelTipoOrganismo.ResourceKeyForTooltip = Nothing
        Me.WinLabelTipoOrganismo.Size = New System.Drawing.Size(105, 24)
        Me.WinLabelTipoOrganismo.TabIndex = 34
        Me.WinLabelTipoOrganismo.TabStop = False
        Me.WinLabelTipoOrganismo.Text = "Tipo organismo:"
        Me.WinLabelTipoOrganismo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'WinTextBoxObservaciones
        '
        Me.WinTextBoxObservaciones.AllowChangeColor = False
        Me.WinTextBoxObservaciones.CurrentEditionMode = Global.Gui.EditionModes.NotMandatory
        Me.WinTextBoxObservaciones.DecimalNumber = 0R
        Me.WinTextBoxObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxObservaciones.Location = New System.Drawing.Point(110, 72)
        Me.WinTextBoxObservaciones.MaxLength = 250
        Me.WinTextBoxObservaciones.Multiline = True
        Me.WinTextBoxObservaciones.Name = "WinTextBoxObservaciones"
        Me.WinTextBoxObservaciones.NumberOfDecimalDigits = CType(2, Short)
        Me.WinTextBoxObservaciones.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxObservaciones.Size = New System.Drawing.Size(240, 50)
        Me.WinTextBoxObservaciones.StoreDecimalNumber = False
        Me.WinTextBoxObservaciones.TabIndex = 3
        Me.WinTextBoxObservaciones.Text = ""
        '
        'WinLabelObservaciones
        '
        Me.WinLabelObservaciones.AllowChangeColor = False
        Me.WinLabelObservaciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelObservaciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelObservaciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelObservaciones.Location = New System.Drawing.Point(14, 72)
        Me.WinLabelObservaciones.Multiline = True
        Me.WinLabelObservaciones.Name = "WinLabelObservaciones"
        Me.WinLabelObservaciones.ReadOnly = True
        Me.WinLabelObservaciones.ResourceKeyForTooltip = Nothing
        Me.WinLabelObservaciones.Size = New System.Drawing.Size(91, 24)
        Me.WinLabelObservaciones.TabIndex = 32
        Me.WinLabelObservaciones.TabStop = False
        Me.WinLabelObservaciones.Text = "Observaciones"
        '
        'WinTextBoxNombre
        '
        Me.WinTextBoxNombre.AllowChangeColor = False
        Me.WinTextBoxNombre.CurrentEditionMode = Global.Gui.EditionModes.Mandatory
        Me.WinTextBoxNombre.DecimalNumber = 0R
        Me.WinTextBoxNombre.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNombre.Location = New System.Drawing.Point(110, 44)
        Me.WinTextBoxNombre.MaxLength = 250
        Me.WinTextBoxNombre.Name = "WinTextBoxNombre"
        Me.WinTextBoxNombre.NumberOfDecimalDigits = CType(2, Short)
        Me.WinTextBoxNombre.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNombre.Size = New System.Drawing.Size(590, 24)
        Me.WinTextBoxNombre.StoreDecimalNumber = False
        Me.WinTextBoxNombre.TabIndex = 2
        Me.WinTextBoxNombre.Text = ""
        '
        'WinTextBoxNIF
        '
        Me.WinTextBoxNIF.AllowChangeColor = False
        Me.WinTextBoxNIF.CurrentEditionMode = Global.Gui.EditionModes.Mandatory
        Me.WinTextBoxNIF.DecimalNumber = 0R
        Me.WinTextBoxNIF.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNIF.Location = New System.Drawing.Point(110, 17)
        Me.WinTextBoxNIF.MaxLength = 15
        Me.WinTextBoxNIF.Name = "WinTextBoxNIF"
        Me.WinTextBoxNIF.NumberOfDecimalDigits = CType(2, Short)
        Me.WinTextBoxNIF.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNIF.Size = New System.Drawing.Size(140, 24)
        Me.WinTextBoxNIF.StoreDecimalNumber = False
        Me.WinTextBoxNIF.TabIndex = 0
        Me.WinTextBoxNIF.Text = ""
        '
        'WinLabelNombre
        '
        Me.WinLabelNombre.AllowChangeColor = False
        Me.WinLabelNombre.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelNombre.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNombre.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelNombre.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelNombre.Location = New System.Drawing.Point(14, 44)
        Me.WinLabelNombre.Multiline = True
        Me.WinLabelNombre.Name = "WinLabelNombre"
        Me.WinLabelNombre.ReadOnly = True
        Me.WinLabelNombre.ResourceKeyForTooltip = Nothing
        Me.WinLabelNombre.Size = New System.Drawing.Size(66, 24)
        Me.WinLabelNombre.TabIndex = 30
        Me.WinLabelNombre.TabStop = False
        Me.WinLabelNombre.Text = "Nombre:"
        '
        'WinLabelNIF
        '
        Me.WinLabelNIF.AllowChangeColor = False
        Me.WinLabelNIF.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelNIF.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNIF.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelNIF.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelNIF.Location = New System.Drawing.Point(14, 17)
        Me.WinLabelNIF.Multiline = True
        Me.WinLabelNIF.Name = "WinLabelNIF"
        Me.WinLabelNIF.ReadOnly = True
        Me.WinLabelNIF.ResourceKeyForTooltip = Nothing
        Me.WinLabelNIF.Size = New System.Drawing.Size(66, 24)
        Me.WinLabelNIF.TabIndex = 28
        Me.WinLabelNIF.TabStop = False
        Me.WinLabelNIF.Text = "NIF:"
        '
        'UCDatosOrganismo
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Controls.Add(Me.WinGroupBoxDatos)
        Me.Name = "UCDatosOrganismo"
        Me.Size = New System.Drawing.Size(715, 144)
        Me.WinGroupBoxDatos.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region 'UI

End Class
