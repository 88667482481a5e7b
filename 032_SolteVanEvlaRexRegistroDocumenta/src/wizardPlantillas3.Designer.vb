<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wizardPlantillas3
    Inherits Gui.Forms.WinUserControl

    'Overrides sustituye a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents labelElegirFormato As Gui.Forms.WinLabel
    Friend WithEvents radioRTF As Gui.Forms.WinRadioButton
    Friend WithEvents radioPDF As Gui.Forms.WinRadioButton
    Friend WithEvents labelNombreFichero As Gui.Forms.WinLabel
    Friend WithEvents textBoxNombreFichero As Gui.Forms.WinTextBox
    Friend WithEvents textBoxCarpeta As Gui.Forms.WinTextBox
    Friend WithEvents buttonExaminar As Gui.Forms.WinButton
    Friend WithEvents labelCarpeta As Gui.Forms.WinLabel

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.labelElegirFormato = New Gui.Forms.WinLabel
        Me.radioRTF = New Gui.Forms.WinRadioButton
        Me.radioPDF = New Gui.Forms.WinRadioButton
        Me.labelNombreFichero = New Gui.Forms.WinLabel
        Me.textBoxNombreFichero = New Gui.Forms.WinTextBox
        Me.textBoxCarpeta = New Gui.Forms.WinTextBox
        Me.buttonExaminar = New Gui.Forms.WinButton
        Me.labelCarpeta = New Gui.Forms.WinLabel
        Me.SuspendLayout()
        '
        'labelElegirFormato
        '
        Me.labelElegirFormato.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelElegirFormato.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelElegirFormato.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelElegirFormato.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelElegirFormato.Location = New System.Drawing.Point(8, 8)
        Me.labelElegirFormato.Multiline = True
        Me.labelElegirFormato.Name = "labelElegirFormato"
        Me.labelElegirFormato.ReadOnly = True
        Me.labelElegirFormato.ResourceKeyForTooltip = Nothing
        Me.labelElegirFormato.Size = New System.Drawing.Size(400, 24)
        Me.labelElegirFormato.TabIndex = 0
        Me.labelElegirFormato.TabStop = False
        Me.labelElegirFormato.Text = "Elija un formato"
        '
        'radioRTF
        '
        Me.radioRTF.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioRTF.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioRTF.Location = New System.Drawing.Point(24, 72)
        Me.radioRTF.Name = "radioRTF"
        Me.radioRTF.ResourceKeyForTooltip = Nothing
        Me.radioRTF.Size = New System.Drawing.Size(176, 24)
        Me.radioRTF.TabIndex = 1
        Me.radioRTF.Text = "RTF"
        '
        'radioPDF
        '
        Me.radioPDF.Checked = True
        Me.radioPDF.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioPDF.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioPDF.Location = New System.Drawing.Point(24, 40)
        Me.radioPDF.Name = "radioPDF"
        Me.radioPDF.ResourceKeyForTooltip = Nothing
        Me.radioPDF.Size = New System.Drawing.Size(176, 24)
        Me.radioPDF.TabIndex = 2
        Me.radioPDF.TabStop = True
        Me.radioPDF.Text = "PDF"
        '
        'labelNombreFichero
        '
        Me.labelNombreFichero.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelNombreFichero.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNombreFichero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelNombreFichero.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelNombreFichero.Location = New System.Drawing.Point(8, 104)
        Me.labelNombreFichero.Multiline = True
        Me.labelNombreFichero.Name = "labelNombreFichero"
        Me.labelNombreFichero.ReadOnly = True
        Me.labelNombreFichero.ResourceKeyForTooltip = Nothing
        Me.labelNombreFichero.Size = New System.Drawing.Size(400, 40)
        Me.labelNombreFichero.TabIndex = 3
        Me.labelNombreFichero.TabStop = False
        Me.labelNombreFichero.Text = "Escriba un nombre para el fichero a crear (no indique la extensión, ya que ésta d" & _
            "epende del formato escogido)"
        '
        'textBoxNombreFichero
        '
        Me.textBoxNombreFichero.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxNombreFichero.DecimalNumber = 0.0R
        Me.textBoxNombreFichero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxNombreFichero.Location = New System.Drawing.Point(16, 144)
        Me.textBoxNombreFichero.Name = "textBoxNombreFichero"
        Me.textBoxNombreFichero.NumberOfDecimalDigits = 2
        Me.textBoxNombreFichero.ResourceKeyForTooltip = Nothing
        Me.textBoxNombreFichero.Size = New System.Drawing.Size(280, 24)
        Me.textBoxNombreFichero.StoreDecimalNumber = False
        Me.textBoxNombreFichero.TabIndex = 4
        Me.textBoxNombreFichero.Text = ""
        '
        'textBoxCarpeta
        '
        Me.textBoxCarpeta.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxCarpeta.DecimalNumber = 0.0R
        Me.textBoxCarpeta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxCarpeta.Location = New System.Drawing.Point(16, 208)
        Me.textBoxCarpeta.Name = "textBoxCarpeta"
        Me.textBoxCarpeta.NumberOfDecimalDigits = 2
        Me.textBoxCarpeta.ResourceKeyForTooltip = Nothing
        Me.textBoxCarpeta.Size = New System.Drawing.Size(280, 24)
        Me.textBoxCarpeta.StoreDecimalNumber = False
        Me.textBoxCarpeta.TabIndex = 5
        Me.textBoxCarpeta.Text = ""
        '
        'buttonExaminar
        '
        Me.buttonExaminar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonExaminar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonExaminar.Location = New System.Drawing.Point(304, 208)
        Me.buttonExaminar.Name = "buttonExaminar"
        Me.buttonExaminar.ResourceKeyForBgImage = Nothing
        Me.buttonExaminar.ResourceKeyForTooltip = Nothing
        Me.buttonExaminar.Size = New System.Drawing.Size(75, 22)
        Me.buttonExaminar.TabIndex = 6
        Me.buttonExaminar.Text = "Examinar..."
        '
        'labelCarpeta
        '
        Me.labelCarpeta.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelCarpeta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCarpeta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelCarpeta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCarpeta.Location = New System.Drawing.Point(8, 176)
        Me.labelCarpeta.Multiline = True
        Me.labelCarpeta.Name = "labelCarpeta"
        Me.labelCarpeta.ReadOnly = True
        Me.labelCarpeta.ResourceKeyForTooltip = Nothing
        Me.labelCarpeta.Size = New System.Drawing.Size(400, 20)
        Me.labelCarpeta.TabIndex = 7
        Me.labelCarpeta.TabStop = False
        Me.labelCarpeta.Text = "Carpeta donde se guardará la plantilla"
        '
        'wizardPlantillas3
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Controls.Add(Me.labelCarpeta)
        Me.Controls.Add(Me.buttonExaminar)
        Me.Controls.Add(Me.textBoxCarpeta)
        Me.Controls.Add(Me.textBoxNombreFichero)
        Me.Controls.Add(Me.labelNombreFichero)
        Me.Controls.Add(Me.radioPDF)
        Me.Controls.Add(Me.radioRTF)
        Me.Controls.Add(Me.labelElegirFormato)
        Me.Name = "wizardPlantillas3"
        Me.Size = New System.Drawing.Size(416, 248)
        Me.ResumeLayout(False)

    End Sub

End Class
