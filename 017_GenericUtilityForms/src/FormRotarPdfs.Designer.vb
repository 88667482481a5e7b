Partial Class FormRotarPdfs
    Inherits Gui.Forms.WinForm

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

    Friend WithEvents buttonAceptar As Gui.Forms.WinButton
    Friend WithEvents comboAngulo As Gui.Forms.WinComboBox
    Friend WithEvents labelAngulo As Gui.Forms.WinLabel
    Friend WithEvents listViewPdfs As Gui.Forms.WinListView
    Friend WithEvents ImageListIconos As System.Windows.Forms.ImageList
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents labelExplicación As Gui.Forms.WinLabel
    Friend WithEvents LabelArchivos As Gui.Forms.WinLabel
    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar utilizando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.comboAngulo = New Gui.Forms.WinComboBox
        Me.labelAngulo = New Gui.Forms.WinLabel
        Me.listViewPdfs = New Gui.Forms.WinListView
        Me.ImageListIconos = New System.Windows.Forms.ImageList(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.labelExplicación = New Gui.Forms.WinLabel
        Me.LabelArchivos = New Gui.Forms.WinLabel
        Me.SuspendLayout()
        '
        'buttonAceptar
        '
        Me.buttonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAceptar.Location = New System.Drawing.Point(652, 264)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.ResourceKeyForBgImage = Nothing
        Me.buttonAceptar.ResourceKeyForTooltip = Nothing
        Me.buttonAceptar.Size = New System.Drawing.Size(72, 22)
        Me.buttonAceptar.TabIndex = 3
        Me.buttonAceptar.Text = "Aplicar"
        '
        'comboAngulo
        '
        Me.comboAngulo.AllowChangeColor = False
        Me.comboAngulo.AutoComplete = True
        Me.comboAngulo.CurrentEditionMode = Gui.EditionModes.None
        Me.comboAngulo.DisplayMember = Nothing
        Me.comboAngulo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboAngulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboAngulo.Items.AddRange(New Object() {"90", "180", "270", "360"})
        Me.comboAngulo.Location = New System.Drawing.Point(584, 264)
        Me.comboAngulo.Name = "comboAngulo"
        Me.comboAngulo.ResourceKeyForTooltip = Nothing
        Me.comboAngulo.Size = New System.Drawing.Size(64, 24)
        Me.comboAngulo.TabIndex = 11
        Me.comboAngulo.ValueMember = Nothing
        '
        'labelAngulo
        '
        Me.labelAngulo.AllowChangeColor = False
        Me.labelAngulo.BackColor = System.Drawing.SystemColors.Window
        Me.labelAngulo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAngulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelAngulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelAngulo.Location = New System.Drawing.Point(504, 264)
        Me.labelAngulo.Multiline = True
        Me.labelAngulo.Name = "labelAngulo"
        Me.labelAngulo.ReadOnly = True
        Me.labelAngulo.ResourceKeyForTooltip = Nothing
        Me.labelAngulo.Size = New System.Drawing.Size(80, 17)
        Me.labelAngulo.TabIndex = 13
        Me.labelAngulo.TabStop = False
        Me.labelAngulo.Text = "Orientación:"
        '
        'listViewPdfs
        '
        Me.listViewPdfs.AllowColumnReorder = True
        Me.listViewPdfs.BackColor = System.Drawing.Color.White
        Me.listViewPdfs.Cursor = System.Windows.Forms.Cursors.Default
        Me.listViewPdfs.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.listViewPdfs.FullRowSelect = True
        Me.listViewPdfs.Location = New System.Drawing.Point(8, 28)
        Me.listViewPdfs.Name = "listViewPdfs"
        Me.listViewPdfs.ResourceKeyForToolTip = Nothing
        Me.listViewPdfs.ShowHandCursor = False
        Me.listViewPdfs.Size = New System.Drawing.Size(800, 228)
        Me.listViewPdfs.TabIndex = 24
        Me.listViewPdfs.View = System.Windows.Forms.View.Details
        '
        'ImageListIconos
        '
        Me.ImageListIconos.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListIconos.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListIconos.TransparentColor = System.Drawing.Color.Transparent
        '
        'buttonCancelar
        '
        Me.buttonCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(728, 264)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(72, 22)
        Me.buttonCancelar.TabIndex = 25
        Me.buttonCancelar.Text = "Finalizar"
        '
        'labelExplicación
        '
        Me.labelExplicación.AllowChangeColor = False
        Me.labelExplicación.BackColor = System.Drawing.SystemColors.Window
        Me.labelExplicación.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelExplicación.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.labelExplicación.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelExplicación.Location = New System.Drawing.Point(8, 264)
        Me.labelExplicación.Multiline = True
        Me.labelExplicación.Name = "labelExplicación"
        Me.labelExplicación.ReadOnly = True
        Me.labelExplicación.ResourceKeyForTooltip = Nothing
        Me.labelExplicación.Size = New System.Drawing.Size(488, 40)
        Me.labelExplicación.TabIndex = 26
        Me.labelExplicación.TabStop = False
        Me.labelExplicación.Text = "La orientación general del .pdf no tiene por que coincidir con la orientación de " & _
            "los elementos que contiene. Seleccione la orientación, aplique y compruebe el res" & _
            "ultado abriendo el archivo haciendo doubleclick sobre la lista"
        '
        'LabelArchivos
        '
        Me.LabelArchivos.AllowChangeColor = False
        Me.LabelArchivos.BackColor = System.Drawing.SystemColors.Window
        Me.LabelArchivos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelArchivos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelArchivos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelArchivos.Location = New System.Drawing.Point(8, 8)
        Me.LabelArchivos.Multiline = True
        Me.LabelArchivos.Name = "LabelArchivos"
        Me.LabelArchivos.ReadOnly = True
        Me.LabelArchivos.ResourceKeyForTooltip = Nothing
        Me.LabelArchivos.Size = New System.Drawing.Size(80, 17)
        Me.LabelArchivos.TabIndex = 27
        Me.LabelArchivos.TabStop = False
        Me.LabelArchivos.Text = "Archivos"
        '
        'FormRotarPdfs
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(818, 312)
        Me.Controls.Add(Me.LabelArchivos)
        Me.Controls.Add(Me.labelExplicación)
        Me.Controls.Add(Me.buttonCancelar)
        Me.Controls.Add(Me.listViewPdfs)
        Me.Controls.Add(Me.labelAngulo)
        Me.Controls.Add(Me.comboAngulo)
        Me.Controls.Add(Me.buttonAceptar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormRotarPdfs"
        Me.Text = "Orientación pdfs"
        Me.Controls.SetChildIndex(Me.buttonAceptar, 0)
        Me.Controls.SetChildIndex(Me.comboAngulo, 0)
        Me.Controls.SetChildIndex(Me.labelAngulo, 0)
        Me.Controls.SetChildIndex(Me.listViewPdfs, 0)
        Me.Controls.SetChildIndex(Me.buttonCancelar, 0)
        Me.Controls.SetChildIndex(Me.labelExplicación, 0)
        Me.Controls.SetChildIndex(Me.LabelArchivos, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
