<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormEstructuraDocumentalCompararVersiones
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormEstructuraDocumentalCompararVersiones))
        Dim XmlDocument As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim XmlSchemaSet As System.Xml.Schema.XmlSchemaSet = New System.Xml.Schema.XmlSchemaSet
        Dim XmlSchemaCompilationSettings As System.Xml.Schema.XmlSchemaCompilationSettings = New System.Xml.Schema.XmlSchemaCompilationSettings
        Dim XmlDocument1 As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim XmlSchemaSet1 As System.Xml.Schema.XmlSchemaSet = New System.Xml.Schema.XmlSchemaSet
        Dim XmlSchemaCompilationSettings1 As System.Xml.Schema.XmlSchemaCompilationSettings = New System.Xml.Schema.XmlSchemaCompilationSettings
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo
        Me.WinButtonAceptar = New Gui.Forms.WinButton
        Me.winButtonCancelar = New Gui.Forms.WinButton
        Me.ImageListIconos = New System.Windows.Forms.ImageList(Me.components)
        Me.treeEstructuraUltimaVersion = New MultiSelectTreeview
        Me.Labeltitulo = New Gui.Forms.WinLabel
        Me.TreeEstructura = New MultiSelectTreeview
        Me.labelUltimaVersion = New Gui.Forms.WinLabel
        Me.labelDocumentoActual = New Gui.Forms.WinLabel
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonAceptar)
        Me.WinRoundPanel1.Controls.Add(Me.winButtonCancelar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(657, 579)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(155, 40)
        Me.WinRoundPanel1.TabIndex = 48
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
        Me.WinButtonAceptar.TabIndex = 19
        Me.WinButtonAceptar.Text = "Aceptar"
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
        Me.winButtonCancelar.TabIndex = 20
        Me.winButtonCancelar.Text = "Cancelar"
        '
        'ImageListIconos
        '
        Me.ImageListIconos.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListIconos.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListIconos.TransparentColor = System.Drawing.Color.Transparent
        '
        'treeEstructuraUltimaVersion
        '
        Me.treeEstructuraUltimaVersion.AllowChangeColor = False
        Me.treeEstructuraUltimaVersion.AllowDrop = True
        Me.treeEstructuraUltimaVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.treeEstructuraUltimaVersion.DescriptionColumn = ""
        Me.treeEstructuraUltimaVersion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.treeEstructuraUltimaVersion.HideSelection = False
        Me.treeEstructuraUltimaVersion.HierarchyDataSet = Nothing
        Me.treeEstructuraUltimaVersion.IdColumn = ""
        Me.treeEstructuraUltimaVersion.ImageIndex = 0
        Me.treeEstructuraUltimaVersion.ImageList = Me.ImageListIconos
        Me.treeEstructuraUltimaVersion.Location = New System.Drawing.Point(12, 71)
        Me.treeEstructuraUltimaVersion.Name = "treeEstructuraUltimaVersion"
        Me.treeEstructuraUltimaVersion.NodeImages = Me.ImageListIconos
        Me.treeEstructuraUltimaVersion.ParentIdColumn = ""
        Me.treeEstructuraUltimaVersion.ResourceKeyForTooltip = Nothing
        Me.treeEstructuraUltimaVersion.RootMode = Gui.Forms.WinTreeView.RootDescription.NullValueInTable
        Me.treeEstructuraUltimaVersion.RootNode = Nothing
        Me.treeEstructuraUltimaVersion.RootValue = Nothing
        Me.treeEstructuraUltimaVersion.SelectedImageIndex = 0
        Me.treeEstructuraUltimaVersion.SelectedNodeBackColor = System.Drawing.SystemColors.Highlight
        Me.treeEstructuraUltimaVersion.SelectedNodeInSelectedNodes = Nothing
        Me.treeEstructuraUltimaVersion.SelectedNodes = CType(resources.GetObject("treeEstructuraUltimaVersion.SelectedNodes"), System.Collections.Generic.List(Of System.Windows.Forms.TreeNode))
        Me.treeEstructuraUltimaVersion.Separator = "\"
        Me.treeEstructuraUltimaVersion.SeparatorAtBeginning = False
        Me.treeEstructuraUltimaVersion.ShowXMLRootNode = True
        Me.treeEstructuraUltimaVersion.Size = New System.Drawing.Size(410, 502)
        Me.treeEstructuraUltimaVersion.TabIndex = 50
        Me.treeEstructuraUltimaVersion.TableIndex = 0
        Me.treeEstructuraUltimaVersion.TableName = Nothing
        Me.treeEstructuraUltimaVersion.XMLHierarchyDocument = XmlDocument
        Me.treeEstructuraUltimaVersion.XMLHierarchyFile = ""
        Me.treeEstructuraUltimaVersion.XMLHierarchyText = ""
        Me.treeEstructuraUltimaVersion.XMLValueAttribute = ""
        '
        'Labeltitulo
        '
        Me.Labeltitulo.AllowChangeColor = False
        Me.Labeltitulo.BackColor = System.Drawing.SystemColors.Window
        Me.Labeltitulo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labeltitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labeltitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labeltitulo.Location = New System.Drawing.Point(21, 12)
        Me.Labeltitulo.Multiline = True
        Me.Labeltitulo.Name = "Labeltitulo"
        Me.Labeltitulo.ReadOnly = True
        Me.Labeltitulo.ResourceKeyForTooltip = Nothing
        Me.Labeltitulo.Size = New System.Drawing.Size(733, 34)
        Me.Labeltitulo.TabIndex = 51
        Me.Labeltitulo.TabStop = False
        Me.Labeltitulo.Text = "Comparar"
        '
        'TreeEstructura
        '
        Me.TreeEstructura.AllowChangeColor = False
        Me.TreeEstructura.AllowDrop = True
        Me.TreeEstructura.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TreeEstructura.DescriptionColumn = ""
        Me.TreeEstructura.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TreeEstructura.HideSelection = False
        Me.TreeEstructura.HierarchyDataSet = Nothing
        Me.TreeEstructura.IdColumn = ""
        Me.TreeEstructura.ImageIndex = 0
        Me.TreeEstructura.ImageList = Me.ImageListIconos
        Me.TreeEstructura.Location = New System.Drawing.Point(422, 71)
        Me.TreeEstructura.Name = "TreeEstructura"
        Me.TreeEstructura.NodeImages = Me.ImageListIconos
        Me.TreeEstructura.ParentIdColumn = ""
        Me.TreeEstructura.ResourceKeyForTooltip = Nothing
        Me.TreeEstructura.RootMode = Gui.Forms.WinTreeView.RootDescription.NullValueInTable
        Me.TreeEstructura.RootNode = Nothing
        Me.TreeEstructura.RootValue = Nothing
        Me.TreeEstructura.SelectedImageIndex = 0
        Me.TreeEstructura.SelectedNodeBackColor = System.Drawing.SystemColors.Highlight
        Me.TreeEstructura.SelectedNodeInSelectedNodes = Nothing
        Me.TreeEstructura.SelectedNodes = CType(resources.GetObject("TreeEstructura.SelectedNodes"), System.Collections.Generic.List(Of System.Windows.Forms.TreeNode))
        Me.TreeEstructura.Separator = "\"
        Me.TreeEstructura.SeparatorAtBeginning = False
        Me.TreeEstructura.ShowXMLRootNode = True
        Me.TreeEstructura.Size = New System.Drawing.Size(410, 502)
        Me.TreeEstructura.TabIndex = 52
        Me.TreeEstructura.TableIndex = 0
        Me.TreeEstructura.TableName = Nothing
        Me.TreeEstructura.XMLHierarchyDocument = XmlDocument1
        Me.TreeEstructura.XMLHierarchyFile = ""
        Me.TreeEstructura.XMLHierarchyText = ""
        Me.TreeEstructura.XMLValueAttribute = ""
        '
        'labelUltimaVersion
        '
        Me.labelUltimaVersion.AllowChangeColor = False
        Me.labelUltimaVersion.BackColor = System.Drawing.SystemColors.Window
        Me.labelUltimaVersion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelUltimaVersion.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelUltimaVersion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelUltimaVersion.Location = New System.Drawing.Point(12, 52)
        Me.labelUltimaVersion.Multiline = True
        Me.labelUltimaVersion.Name = "labelUltimaVersion"
        Me.labelUltimaVersion.ReadOnly = True
        Me.labelUltimaVersion.ResourceKeyForTooltip = Nothing
        Me.labelUltimaVersion.Size = New System.Drawing.Size(370, 18)
        Me.labelUltimaVersion.TabIndex = 53
        Me.labelUltimaVersion.TabStop = False
        Me.labelUltimaVersion.Text = "Última versión"
        '
        'labelDocumentoActual
        '
        Me.labelDocumentoActual.AllowChangeColor = False
        Me.labelDocumentoActual.BackColor = System.Drawing.SystemColors.Window
        Me.labelDocumentoActual.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDocumentoActual.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelDocumentoActual.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDocumentoActual.Location = New System.Drawing.Point(422, 52)
        Me.labelDocumentoActual.Multiline = True
        Me.labelDocumentoActual.Name = "labelDocumentoActual"
        Me.labelDocumentoActual.ReadOnly = True
        Me.labelDocumentoActual.ResourceKeyForTooltip = Nothing
        Me.labelDocumentoActual.Size = New System.Drawing.Size(363, 18)
        Me.labelDocumentoActual.TabIndex = 54
        Me.labelDocumentoActual.TabStop = False
        Me.labelDocumentoActual.Text = "Documento actual"
        '
        'FormEstructuraDocumentalCompararVersiones
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(842, 627)
        Me.Controls.Add(Me.labelDocumentoActual)
        Me.Controls.Add(Me.labelUltimaVersion)
        Me.Controls.Add(Me.TreeEstructura)
        Me.Controls.Add(Me.Labeltitulo)
        Me.Controls.Add(Me.treeEstructuraUltimaVersion)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormEstructuraDocumentalCompararVersiones"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Comparar Versiones"
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.treeEstructuraUltimaVersion, 0)
        Me.Controls.SetChildIndex(Me.Labeltitulo, 0)
        Me.Controls.SetChildIndex(Me.TreeEstructura, 0)
        Me.Controls.SetChildIndex(Me.labelUltimaVersion, 0)
        Me.Controls.SetChildIndex(Me.labelDocumentoActual, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents WinRoundPanel1 As SolteVan.EvlaRex.PanelRedondo
    Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Friend WithEvents winButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents ImageListIconos As System.Windows.Forms.ImageList
    Public WithEvents treeEstructuraUltimaVersion As MultiSelectTreeview
    Friend WithEvents Labeltitulo As Gui.Forms.WinLabel
    Public WithEvents TreeEstructura As MultiSelectTreeview
    Friend WithEvents labelUltimaVersion As Gui.Forms.WinLabel
    Friend WithEvents labelDocumentoActual As Gui.Forms.WinLabel
End Class
