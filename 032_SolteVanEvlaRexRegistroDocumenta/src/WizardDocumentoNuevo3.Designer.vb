Partial Class WizardDocumentoNuevo3
    Inherits Gui.Forms.WinUserControl

    Friend WithEvents treeCarpetas As Gui.Forms.WinTreeView
    Friend WithEvents ImageListIconos As System.Windows.Forms.ImageList
    Friend WithEvents labelTituloDescripcionDocumento As Gui.Forms.WinLabel
    Friend WithEvents labelTituloDescripcionEstructura As Gui.Forms.WinLabel
    Friend WithEvents txtDescripcionDocumento As Gui.Forms.WinTextBox
    Friend WithEvents txtDescripcionEstructura As Gui.Forms.WinTextBox
    Friend WithEvents chkClonarColegiados As Gui.Forms.WinCheckBox
    Friend WithEvents lblAsterisco1 As Gui.Forms.WinLabel
    Friend WithEvents picIconoAyudaAsterisco1 As Gui.Forms.WinPictureBox
    Friend WithEvents chkSuperficies As Gui.Forms.WinCheckBox

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim schemaExplorador As New System.Xml.XmlDocument
        Dim schemas As System.Xml.Schema.XmlSchemaSet = New System.Xml.Schema.XmlSchemaSet()
        Dim settings As System.Xml.Schema.XmlSchemaCompilationSettings = New System.Xml.Schema.XmlSchemaCompilationSettings()
        Me.treeCarpetas = New Gui.Forms.WinTreeView
        Me.ImageListIconos = New System.Windows.Forms.ImageList(Me.components)
        Me.labelTituloDescripcionDocumento = New Gui.Forms.WinLabel
        Me.labelTituloDescripcionEstructura = New Gui.Forms.WinLabel
        Me.txtDescripcionDocumento = New Gui.Forms.WinTextBox
        Me.txtDescripcionEstructura = New Gui.Forms.WinTextBox
        Me.chkClonarColegiados = New Gui.Forms.WinCheckBox
        Me.lblAsterisco1 = New Gui.Forms.WinLabel
        Me.picIconoAyudaAsterisco1 = New Gui.Forms.WinPictureBox
        Me.chkSuperficies = New Gui.Forms.WinCheckBox
        CType(Me.picIconoAyudaAsterisco1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'treeCarpetas
        '
        Me.treeCarpetas.AllowChangeColor = False
        Me.treeCarpetas.DescriptionColumn = ""
        Me.treeCarpetas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.treeCarpetas.HierarchyDataSet = Nothing
        Me.treeCarpetas.IdColumn = ""
        Me.treeCarpetas.Location = New System.Drawing.Point(10, 18)
        Me.treeCarpetas.Name = "treeCarpetas"
        Me.treeCarpetas.NodeImages = Nothing
        Me.treeCarpetas.ParentIdColumn = ""
        Me.treeCarpetas.ResourceKeyForTooltip = Nothing
        Me.treeCarpetas.RootMode = Gui.Forms.WinTreeView.RootDescription.NullValueInTable
        Me.treeCarpetas.RootNode = Nothing
        Me.treeCarpetas.RootValue = Nothing
        Me.treeCarpetas.Separator = "\"
        Me.treeCarpetas.SeparatorAtBeginning = False
        Me.treeCarpetas.ShowXMLRootNode = True
        Me.treeCarpetas.Size = New System.Drawing.Size(365, 424)
        Me.treeCarpetas.TabIndex = 1
        Me.treeCarpetas.TableIndex = 0
        Me.treeCarpetas.TableName = Nothing
        '
        'ImageListIconos
        '
        Me.ImageListIconos.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListIconos.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListIconos.TransparentColor = System.Drawing.Color.Transparent
        '
        'labelTituloDescripcionDocumento
        '
        Me.labelTituloDescripcionDocumento.AllowChangeColor = False
        Me.labelTituloDescripcionDocumento.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelTituloDescripcionDocumento.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTituloDescripcionDocumento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTituloDescripcionDocumento.Location = New System.Drawing.Point(392, 18)
        Me.labelTituloDescripcionDocumento.Multiline = True
        Me.labelTituloDescripcionDocumento.Name = "labelTituloDescripcionDocumento"
        Me.labelTituloDescripcionDocumento.ReadOnly = True
        Me.labelTituloDescripcionDocumento.ResourceKeyForTooltip = Nothing
        Me.labelTituloDescripcionDocumento.Size = New System.Drawing.Size(314, 17)
        Me.labelTituloDescripcionDocumento.TabIndex = 249
        Me.labelTituloDescripcionDocumento.TabStop = False
        Me.labelTituloDescripcionDocumento.Text = "Descripción del tipo de documento seleccionado"
        '
        'labelTituloDescripcionEstructura
        '
        Me.labelTituloDescripcionEstructura.AllowChangeColor = False
        Me.labelTituloDescripcionEstructura.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelTituloDescripcionEstructura.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTituloDescripcionEstructura.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTituloDescripcionEstructura.Location = New System.Drawing.Point(445, 491)
        Me.labelTituloDescripcionEstructura.Multiline = True
        Me.labelTituloDescripcionEstructura.Name = "labelTituloDescripcionEstructura"
        Me.labelTituloDescripcionEstructura.ReadOnly = True
        Me.labelTituloDescripcionEstructura.ResourceKeyForTooltip = Nothing
        Me.labelTituloDescripcionEstructura.Size = New System.Drawing.Size(314, 20)
        Me.labelTituloDescripcionEstructura.TabIndex = 250
        Me.labelTituloDescripcionEstructura.TabStop = False
        Me.labelTituloDescripcionEstructura.Text = "Descripcion de la carpeta seleccionada"
        Me.labelTituloDescripcionEstructura.Visible = False
        '
        'txtDescripcionDocumento
        '
        Me.txtDescripcionDocumento.AllowChangeColor = False
        Me.txtDescripcionDocumento.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.txtDescripcionDocumento.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDescripcionDocumento.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtDescripcionDocumento.DecimalNumber = 0
        Me.txtDescripcionDocumento.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDescripcionDocumento.Location = New System.Drawing.Point(392, 37)
        Me.txtDescripcionDocumento.Multiline = True
        Me.txtDescripcionDocumento.Name = "txtDescripcionDocumento"
        Me.txtDescripcionDocumento.NumberOfDecimalDigits = 2
        Me.txtDescripcionDocumento.ReadOnly = True
        Me.txtDescripcionDocumento.ResourceKeyForTooltip = Nothing
        Me.txtDescripcionDocumento.Size = New System.Drawing.Size(362, 405)
        Me.txtDescripcionDocumento.StoreDecimalNumber = False
        Me.txtDescripcionDocumento.TabIndex = 251
        '
        'txtDescripcionEstructura
        '
        Me.txtDescripcionEstructura.AllowChangeColor = False
        Me.txtDescripcionEstructura.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.txtDescripcionEstructura.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDescripcionEstructura.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtDescripcionEstructura.DecimalNumber = 0
        Me.txtDescripcionEstructura.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtDescripcionEstructura.Location = New System.Drawing.Point(445, 511)
        Me.txtDescripcionEstructura.Multiline = True
        Me.txtDescripcionEstructura.Name = "txtDescripcionEstructura"
        Me.txtDescripcionEstructura.NumberOfDecimalDigits = 2
        Me.txtDescripcionEstructura.ReadOnly = True
        Me.txtDescripcionEstructura.ResourceKeyForTooltip = Nothing
        Me.txtDescripcionEstructura.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDescripcionEstructura.Size = New System.Drawing.Size(314, 21)
        Me.txtDescripcionEstructura.StoreDecimalNumber = False
        Me.txtDescripcionEstructura.TabIndex = 252
        Me.txtDescripcionEstructura.Visible = False
        '
        'chkClonarColegiados
        '
        Me.chkClonarColegiados.AutoSize = True
        Me.chkClonarColegiados.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkClonarColegiados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.chkClonarColegiados.Location = New System.Drawing.Point(10, 448)
        Me.chkClonarColegiados.Name = "chkClonarColegiados"
        Me.chkClonarColegiados.ResourceKeyForTooltip = Nothing
        Me.chkClonarColegiados.Size = New System.Drawing.Size(230, 22)
        Me.chkClonarColegiados.TabIndex = 253
        Me.chkClonarColegiados.Text = "Clonar colegiados y encargantes"
        Me.chkClonarColegiados.UseVisualStyleBackColor = True
        '
        'lblAsterisco1
        '
        Me.lblAsterisco1.AllowChangeColor = False
        Me.lblAsterisco1.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.lblAsterisco1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblAsterisco1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblAsterisco1.Location = New System.Drawing.Point(10, 477)
        Me.lblAsterisco1.Multiline = True
        Me.lblAsterisco1.Name = "lblAsterisco1"
        Me.lblAsterisco1.ReadOnly = True
        Me.lblAsterisco1.ResourceKeyForTooltip = Nothing
        Me.lblAsterisco1.Size = New System.Drawing.Size(719, 53)
        Me.lblAsterisco1.TabIndex = 255
        Me.lblAsterisco1.TabStop = False
        '
        'picIconoAyudaAsterisco1
        '
        Me.picIconoAyudaAsterisco1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picIconoAyudaAsterisco1.Location = New System.Drawing.Point(735, 477)
        Me.picIconoAyudaAsterisco1.Name = "picIconoAyudaAsterisco1"
        Me.picIconoAyudaAsterisco1.ResourceKeyForTooltip = Nothing
        Me.picIconoAyudaAsterisco1.Size = New System.Drawing.Size(24, 24)
        Me.picIconoAyudaAsterisco1.TabIndex = 257
        Me.picIconoAyudaAsterisco1.TabStop = False
        Me.picIconoAyudaAsterisco1.Visible = False
        '
        'chkSuperficies
        '
        Me.chkSuperficies.AutoSize = True
        Me.chkSuperficies.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkSuperficies.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.chkSuperficies.Location = New System.Drawing.Point(246, 449)
        Me.chkSuperficies.Name = "chkSuperficies"
        Me.chkSuperficies.ResourceKeyForTooltip = Nothing
        Me.chkSuperficies.Size = New System.Drawing.Size(138, 22)
        Me.chkSuperficies.TabIndex = 258
        Me.chkSuperficies.Text = "Clonar superficies"
        Me.chkSuperficies.UseVisualStyleBackColor = True
        '
        'WizardDocumentoNuevo3
        '
        Me.Controls.Add(Me.chkSuperficies)
        Me.Controls.Add(Me.lblAsterisco1)
        Me.Controls.Add(Me.picIconoAyudaAsterisco1)
        Me.Controls.Add(Me.chkClonarColegiados)
        Me.Controls.Add(Me.txtDescripcionEstructura)
        Me.Controls.Add(Me.txtDescripcionDocumento)
        Me.Controls.Add(Me.labelTituloDescripcionEstructura)
        Me.Controls.Add(Me.labelTituloDescripcionDocumento)
        Me.Controls.Add(Me.treeCarpetas)
        Me.Name = "WizardDocumentoNuevo3"
        Me.Size = New System.Drawing.Size(778, 537)
        CType(Me.picIconoAyudaAsterisco1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
