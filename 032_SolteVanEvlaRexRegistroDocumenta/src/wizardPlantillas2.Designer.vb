Partial Class wizardPlantillas2
    Inherits Gui.Forms.WinUserControl

    Friend WithEvents labelVistaPrevia As Gui.Forms.WinLabel
    Friend WithEvents richTextVistaPrevia As Gui.Forms.WinRichTextBox
    Friend WithEvents listBoxPlantillas As Gui.Forms.WinListBox
    Friend WithEvents labelDescripcionPaso2 As Gui.Forms.WinLabel

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Private Sub InitializeComponent()
        Me.labelDescripcionPaso2 = New Gui.Forms.WinLabel
        Me.listBoxPlantillas = New Gui.Forms.WinListBox
        Me.richTextVistaPrevia = New Gui.Forms.WinRichTextBox
        Me.labelVistaPrevia = New Gui.Forms.WinLabel
        Me.buttonUp = New Gui.Forms.WinImageButton
        Me.buttonDown = New Gui.Forms.WinImageButton
        Me.SuspendLayout()
        '
        'labelDescripcionPaso2
        '
        Me.labelDescripcionPaso2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelDescripcionPaso2.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelDescripcionPaso2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDescripcionPaso2.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDescripcionPaso2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDescripcionPaso2.Location = New System.Drawing.Point(8, 8)
        Me.labelDescripcionPaso2.Multiline = True
        Me.labelDescripcionPaso2.Name = "labelDescripcionPaso2"
        Me.labelDescripcionPaso2.ReadOnly = True
        Me.labelDescripcionPaso2.ResourceKeyForTooltip = Nothing
        Me.labelDescripcionPaso2.Size = New System.Drawing.Size(600, 24)
        Me.labelDescripcionPaso2.TabIndex = 4
        Me.labelDescripcionPaso2.TabStop = False
        Me.labelDescripcionPaso2.Text = "Seleccione el orden de las plantillas:"
        '
        'listBoxPlantillas
        '
        Me.listBoxPlantillas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listBoxPlantillas.CheckedList = False
        Me.listBoxPlantillas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.listBoxPlantillas.ItemHeight = 16
        Me.listBoxPlantillas.Location = New System.Drawing.Point(8, 32)
        Me.listBoxPlantillas.Name = "listBoxPlantillas"
        Me.listBoxPlantillas.ResourceKeyForTooltip = Nothing
        Me.listBoxPlantillas.Size = New System.Drawing.Size(552, 228)
        Me.listBoxPlantillas.TabIndex = 12
        '
        'richTextVistaPrevia
        '
        Me.richTextVistaPrevia.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.richTextVistaPrevia.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.richTextVistaPrevia.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.richTextVistaPrevia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.richTextVistaPrevia.Location = New System.Drawing.Point(8, 288)
        Me.richTextVistaPrevia.Name = "richTextVistaPrevia"
        Me.richTextVistaPrevia.ResourceKeyForTooltip = Nothing
        Me.richTextVistaPrevia.Size = New System.Drawing.Size(600, 160)
        Me.richTextVistaPrevia.TabIndex = 15
        Me.richTextVistaPrevia.Text = ""
        '
        'labelVistaPrevia
        '
        Me.labelVistaPrevia.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelVistaPrevia.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelVistaPrevia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelVistaPrevia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelVistaPrevia.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelVistaPrevia.Location = New System.Drawing.Point(8, 264)
        Me.labelVistaPrevia.Multiline = True
        Me.labelVistaPrevia.Name = "labelVistaPrevia"
        Me.labelVistaPrevia.ReadOnly = True
        Me.labelVistaPrevia.ResourceKeyForTooltip = Nothing
        Me.labelVistaPrevia.Size = New System.Drawing.Size(600, 24)
        Me.labelVistaPrevia.TabIndex = 16
        Me.labelVistaPrevia.TabStop = False
        Me.labelVistaPrevia.Text = "Vista Previa:"
        '
        'buttonUp
        '
        Me.buttonUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonUp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.buttonUp.DialogResult = System.Windows.Forms.DialogResult.None
        Me.buttonUp.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.buttonUp.Location = New System.Drawing.Point(568, 104)
        Me.buttonUp.Name = "buttonUp"
        Me.buttonUp.ResourceKeyForImage = "botonArriba"
        Me.buttonUp.ResourceKeyForImageDown = "botonArribaDown"
        Me.buttonUp.ResourceKeyForImageOver = "botonArribaOver"
        Me.buttonUp.ResourceKeyForText = Nothing
        Me.buttonUp.ResourceKeyForTooltip = Nothing
        Me.buttonUp.Size = New System.Drawing.Size(27, 20)
        Me.buttonUp.TabIndex = 17
        Me.buttonUp.TabStop = False
        '
        'buttonDown
        '
        Me.buttonDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonDown.Cursor = System.Windows.Forms.Cursors.Hand
        Me.buttonDown.DialogResult = System.Windows.Forms.DialogResult.None
        Me.buttonDown.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.buttonDown.Location = New System.Drawing.Point(568, 160)
        Me.buttonDown.Name = "buttonDown"
        Me.buttonDown.ResourceKeyForImage = "botonAbajo"
        Me.buttonDown.ResourceKeyForImageDown = "botonAbajoDown"
        Me.buttonDown.ResourceKeyForImageOver = "botonAbajoOver"
        Me.buttonDown.ResourceKeyForText = Nothing
        Me.buttonDown.ResourceKeyForTooltip = Nothing
        Me.buttonDown.Size = New System.Drawing.Size(27, 20)
        Me.buttonDown.TabIndex = 18
        Me.buttonDown.TabStop = False
        '
        'wizardPlantillas2
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Controls.Add(Me.buttonDown)
        Me.Controls.Add(Me.buttonUp)
        Me.Controls.Add(Me.labelVistaPrevia)
        Me.Controls.Add(Me.richTextVistaPrevia)
        Me.Controls.Add(Me.listBoxPlantillas)
        Me.Controls.Add(Me.labelDescripcionPaso2)
        Me.Name = "wizardPlantillas2"
        Me.Size = New System.Drawing.Size(616, 456)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents buttonUp As Gui.Forms.WinImageButton
    Friend WithEvents buttonDown As Gui.Forms.WinImageButton

End Class
