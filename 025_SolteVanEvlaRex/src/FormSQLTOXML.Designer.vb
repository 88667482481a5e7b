Partial Class FormSQLTOXML
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    Friend WithEvents buttonTOXML As Gui.Forms.WinButton
    Friend WithEvents buttonXMLEsquema As Gui.Forms.WinButton
    Public WithEvents TextBoxXML As Gui.Forms.WinTextBox
    Friend WithEvents buttonToDataSet As Gui.Forms.WinButton
    Friend WithEvents buttonClearDataSet As Gui.Forms.WinButton
    Public WithEvents TextBoxNombreTabla As Gui.Forms.WinTextBox
    Friend WithEvents WinLabel1 As Gui.Forms.WinLabel
    Friend WithEvents WinLabel2 As Gui.Forms.WinLabel
    Public WithEvents TextBoxConsulta As Gui.Forms.WinTextBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TextBoxXML = New Gui.Forms.WinTextBox()
        Me.buttonTOXML = New Gui.Forms.WinButton()
        Me.buttonXMLEsquema = New Gui.Forms.WinButton()
        Me.buttonToDataSet = New Gui.Forms.WinButton()
        Me.buttonClearDataSet = New Gui.Forms.WinButton()
        Me.TextBoxNombreTabla = New Gui.Forms.WinTextBox()
        Me.WinLabel1 = New Gui.Forms.WinLabel()
        Me.TextBoxConsulta = New Gui.Forms.WinTextBox()
        Me.WinLabel2 = New Gui.Forms.WinLabel()
        Me.SuspendLayout()
        '
        'TextBoxXML
        '
        Me.TextBoxXML.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.TextBoxXML.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.TextBoxXML.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxXML.DecimalNumber = 0
        Me.TextBoxXML.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxXML.Location = New System.Drawing.Point(64, 136)
        Me.TextBoxXML.MaxLength = 250
        Me.TextBoxXML.Multiline = True
        Me.TextBoxXML.Name = "TextBoxXML"
        Me.TextBoxXML.NumberOfDecimalDigits = 2
        Me.TextBoxXML.ResourceKeyForTooltip = Nothing
        Me.TextBoxXML.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBoxXML.Size = New System.Drawing.Size(664, 344)
        Me.TextBoxXML.StoreDecimalNumber = False
        Me.TextBoxXML.TabIndex = 6
        Me.TextBoxXML.Text = ""
        '
        'buttonTOXML
        '
        Me.buttonTOXML.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.buttonTOXML.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonTOXML.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonTOXML.Location = New System.Drawing.Point(632, 32)
        Me.buttonTOXML.Name = "buttonTOXML"
        Me.buttonTOXML.ResourceKeyForBgImage = Nothing
        Me.buttonTOXML.ResourceKeyForTooltip = Nothing
        Me.buttonTOXML.Size = New System.Drawing.Size(80, 24)
        Me.buttonTOXML.TabIndex = 3
        Me.buttonTOXML.Text = "TOXML"
        '
        'buttonXMLEsquema
        '
        Me.buttonXMLEsquema.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.buttonXMLEsquema.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonXMLEsquema.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonXMLEsquema.Location = New System.Drawing.Point(632, 56)
        Me.buttonXMLEsquema.Name = "buttonXMLEsquema"
        Me.buttonXMLEsquema.ResourceKeyForBgImage = Nothing
        Me.buttonXMLEsquema.ResourceKeyForTooltip = Nothing
        Me.buttonXMLEsquema.Size = New System.Drawing.Size(80, 24)
        Me.buttonXMLEsquema.TabIndex = 4
        Me.buttonXMLEsquema.Text = "TOXMLEsq."
        '
        'buttonToDataSet
        '
        Me.buttonToDataSet.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.buttonToDataSet.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonToDataSet.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonToDataSet.Location = New System.Drawing.Point(632, 8)
        Me.buttonToDataSet.Name = "buttonToDataSet"
        Me.buttonToDataSet.ResourceKeyForBgImage = Nothing
        Me.buttonToDataSet.ResourceKeyForTooltip = Nothing
        Me.buttonToDataSet.Size = New System.Drawing.Size(80, 24)
        Me.buttonToDataSet.TabIndex = 2
        Me.buttonToDataSet.Text = "ToDataSet"
        '
        'buttonClearDataSet
        '
        Me.buttonClearDataSet.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.buttonClearDataSet.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonClearDataSet.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonClearDataSet.Location = New System.Drawing.Point(632, 80)
        Me.buttonClearDataSet.Name = "buttonClearDataSet"
        Me.buttonClearDataSet.ResourceKeyForBgImage = Nothing
        Me.buttonClearDataSet.ResourceKeyForTooltip = Nothing
        Me.buttonClearDataSet.Size = New System.Drawing.Size(80, 24)
        Me.buttonClearDataSet.TabIndex = 5
        Me.buttonClearDataSet.Text = "ClearDataSet"
        '
        'TextBoxNombreTabla
        '
        Me.TextBoxNombreTabla.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.TextBoxNombreTabla.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.TextBoxNombreTabla.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxNombreTabla.DecimalNumber = 0
        Me.TextBoxNombreTabla.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxNombreTabla.Location = New System.Drawing.Point(376, 104)
        Me.TextBoxNombreTabla.MaxLength = 250
        Me.TextBoxNombreTabla.Name = "TextBoxNombreTabla"
        Me.TextBoxNombreTabla.NumberOfDecimalDigits = 2
        Me.TextBoxNombreTabla.ResourceKeyForTooltip = Nothing
        Me.TextBoxNombreTabla.Size = New System.Drawing.Size(248, 24)
        Me.TextBoxNombreTabla.StoreDecimalNumber = False
        Me.TextBoxNombreTabla.TabIndex = 1
        Me.TextBoxNombreTabla.Text = ""
        '
        'WinLabel1
        '
        Me.WinLabel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabel1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabel1.Location = New System.Drawing.Point(8, 8)
        Me.WinLabel1.Multiline = True
        Me.WinLabel1.Name = "WinLabel1"
        Me.WinLabel1.ReadOnly = True
        Me.WinLabel1.ResourceKeyForTooltip = Nothing
        Me.WinLabel1.Size = New System.Drawing.Size(48, 17)
        Me.WinLabel1.TabIndex = 23
        Me.WinLabel1.TabStop = False
        Me.WinLabel1.Text = "Query"
        '
        'TextBoxConsulta
        '
        Me.TextBoxConsulta.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.TextBoxConsulta.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.TextBoxConsulta.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxConsulta.DecimalNumber = 0
        Me.TextBoxConsulta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxConsulta.Location = New System.Drawing.Point(64, 8)
        Me.TextBoxConsulta.MaxLength = 250
        Me.TextBoxConsulta.Multiline = True
        Me.TextBoxConsulta.Name = "TextBoxConsulta"
        Me.TextBoxConsulta.NumberOfDecimalDigits = 2
        Me.TextBoxConsulta.ResourceKeyForTooltip = Nothing
        Me.TextBoxConsulta.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBoxConsulta.Size = New System.Drawing.Size(560, 96)
        Me.TextBoxConsulta.StoreDecimalNumber = False
        Me.TextBoxConsulta.TabIndex = 0
        Me.TextBoxConsulta.Text = ""
        '
        'WinLabel2
        '
        Me.WinLabel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabel2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabel2.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabel2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabel2.Location = New System.Drawing.Point(224, 104)
        Me.WinLabel2.Multiline = True
        Me.WinLabel2.Name = "WinLabel2"
        Me.WinLabel2.ReadOnly = True
        Me.WinLabel2.ResourceKeyForTooltip = Nothing
        Me.WinLabel2.Size = New System.Drawing.Size(152, 17)
        Me.WinLabel2.TabIndex = 27
        Me.WinLabel2.TabStop = False
        Me.WinLabel2.Text = "Table Name in  DataSet"
        '
        'FormSQLTOXML
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(770, 488)
        Me.Controls.Add(Me.WinLabel2)
        Me.Controls.Add(Me.TextBoxNombreTabla)
        Me.Controls.Add(Me.buttonClearDataSet)
        Me.Controls.Add(Me.buttonToDataSet)
        Me.Controls.Add(Me.buttonXMLEsquema)
        Me.Controls.Add(Me.buttonTOXML)
        Me.Controls.Add(Me.TextBoxXML)
        Me.Controls.Add(Me.WinLabel1)
        Me.Controls.Add(Me.TextBoxConsulta)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSQLTOXML"
        Me.Text = "FormSQLTOXML"
        Me.Controls.SetChildIndex(Me.TextBoxConsulta, 0)
        Me.Controls.SetChildIndex(Me.WinLabel1, 0)
        Me.Controls.SetChildIndex(Me.TextBoxXML, 0)
        Me.Controls.SetChildIndex(Me.buttonTOXML, 0)
        Me.Controls.SetChildIndex(Me.buttonXMLEsquema, 0)
        Me.Controls.SetChildIndex(Me.buttonToDataSet, 0)
        Me.Controls.SetChildIndex(Me.buttonClearDataSet, 0)
        Me.Controls.SetChildIndex(Me.TextBoxNombreTabla, 0)
        Me.Controls.SetChildIndex(Me.WinLabel2, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
