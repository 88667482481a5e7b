Partial Public Class FormColasTrabajo

    'form remplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            m_oMeFormColasTrabajoCode.PararHilo()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents treeViewColas As Gui.Forms.WinTreeView
    Friend WithEvents labelDelegacion As Gui.Forms.WinLabel
    Friend WithEvents cboDelegacion As Gui.Forms.WinComboBox
    Friend WithEvents PanelTop As Gui.Forms.WinPanel
    Friend WithEvents PanelIzq As Gui.Forms.WinPanel
    Friend WithEvents PanelDrcha As Gui.Forms.WinPanel
    Friend WithEvents PanelTodo As Gui.Forms.WinPanel
    Friend WithEvents SplitterTop As System.Windows.Forms.Splitter
    Friend WithEvents SplitterMiddle As System.Windows.Forms.Splitter
    Friend WithEvents lvwElementosColas As Gui.Forms.WinListView
    Friend WithEvents PanelBottom As Gui.Forms.WinPanel
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents WinDateTimePickerFechaEntradaI As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinDateTimePickerFechaEntradaF As Gui.Forms.WinDateTimePicker
    Friend WithEvents LabelFechaInicial As Gui.Forms.WinLabel
    Friend WithEvents LabelFechaFinal As Gui.Forms.WinLabel
    Friend WithEvents LabelUsuario As Gui.Forms.WinLabel
    Friend WithEvents cboUsuariosDelegacion As Gui.Forms.WinComboBox

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar utilizando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.treeViewColas = New Gui.Forms.WinTreeView
        Me.labelDelegacion = New Gui.Forms.WinLabel
        Me.cboDelegacion = New Gui.Forms.WinComboBox
        Me.PanelTop = New Gui.Forms.WinPanel
        Me.LabelUsuario = New Gui.Forms.WinLabel
        Me.cboUsuariosDelegacion = New Gui.Forms.WinComboBox
        Me.LabelFechaFinal = New Gui.Forms.WinLabel
        Me.LabelFechaInicial = New Gui.Forms.WinLabel
        Me.WinDateTimePickerFechaEntradaF = New Gui.Forms.WinDateTimePicker
        Me.WinDateTimePickerFechaEntradaI = New Gui.Forms.WinDateTimePicker
        Me.PanelIzq = New Gui.Forms.WinPanel
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.PanelDrcha = New Gui.Forms.WinPanel
        Me.lvwElementosColas = New Gui.Forms.WinListView
        Me.PanelTodo = New Gui.Forms.WinPanel
        Me.SplitterMiddle = New System.Windows.Forms.Splitter
        Me.SplitterTop = New System.Windows.Forms.Splitter
        Me.PanelBottom = New Gui.Forms.WinPanel
        Me.PanelTop.SuspendLayout()
        Me.PanelIzq.SuspendLayout()
        Me.PanelDrcha.SuspendLayout()
        Me.PanelTodo.SuspendLayout()
        Me.SuspendLayout()
        '
        'treeViewColas
        '
        Me.treeViewColas.AllowDrop = True
        Me.treeViewColas.DescriptionColumn = ""
        Me.treeViewColas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeViewColas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.treeViewColas.HideSelection = False
        Me.treeViewColas.HierarchyDataSet = Nothing
        Me.treeViewColas.IdColumn = ""
        Me.treeViewColas.ImageIndex = -1
        Me.treeViewColas.Location = New System.Drawing.Point(8, 0)
        Me.treeViewColas.Name = "treeViewColas"
        Me.treeViewColas.NodeImages = Nothing
        Me.treeViewColas.ParentIdColumn = ""
        Me.treeViewColas.ResourceKeyForTooltip = Nothing
        Me.treeViewColas.RootMode = Gui.Forms.WinTreeView.RootDescription.NullValueInTable
        Me.treeViewColas.RootNode = Nothing
        Me.treeViewColas.RootValue = Nothing
        Me.treeViewColas.SelectedImageIndex = -1
        Me.treeViewColas.Separator = "\"
        Me.treeViewColas.SeparatorAtBeginning = False
        Me.treeViewColas.ShowPlusMinus = False
        Me.treeViewColas.ShowXMLRootNode = True
        Me.treeViewColas.Size = New System.Drawing.Size(277, 582)
        Me.treeViewColas.TabIndex = 2
        Me.treeViewColas.TableIndex = 0
        Me.treeViewColas.TableName = Nothing
        Me.treeViewColas.XMLHierarchyFile = ""
        Me.treeViewColas.XMLHierarchyText = ""
        Me.treeViewColas.XMLValueAttribute = ""
        '
        'labelDelegacion
        '
        Me.labelDelegacion.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelDelegacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDelegacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDelegacion.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelDelegacion.Location = New System.Drawing.Point(8, 16)
        Me.labelDelegacion.Multiline = True
        Me.labelDelegacion.Name = "labelDelegacion"
        Me.labelDelegacion.ReadOnly = True
        Me.labelDelegacion.ResourceKeyForTooltip = Nothing
        Me.labelDelegacion.Size = New System.Drawing.Size(72, 20)
        Me.labelDelegacion.TabIndex = 4
        Me.labelDelegacion.TabStop = False
        Me.labelDelegacion.Text = ""
        '
        'cboDelegacion
        '
        Me.cboDelegacion.AutoComplete = False
        Me.cboDelegacion.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.cboDelegacion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.cboDelegacion.DisplayMember = Nothing
        Me.cboDelegacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDelegacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.cboDelegacion.Location = New System.Drawing.Point(80, 16)
        Me.cboDelegacion.Name = "cboDelegacion"
        Me.cboDelegacion.ResourceKeyForTooltip = Nothing
        Me.cboDelegacion.Size = New System.Drawing.Size(184, 24)
        Me.cboDelegacion.TabIndex = 5
        Me.cboDelegacion.ValueMember = Nothing
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.LabelUsuario)
        Me.PanelTop.Controls.Add(Me.cboUsuariosDelegacion)
        Me.PanelTop.Controls.Add(Me.LabelFechaFinal)
        Me.PanelTop.Controls.Add(Me.LabelFechaInicial)
        Me.PanelTop.Controls.Add(Me.WinDateTimePickerFechaEntradaF)
        Me.PanelTop.Controls.Add(Me.WinDateTimePickerFechaEntradaI)
        Me.PanelTop.Controls.Add(Me.cboDelegacion)
        Me.PanelTop.Controls.Add(Me.labelDelegacion)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(784, 56)
        Me.PanelTop.TabIndex = 7
        '
        'LabelUsuario
        '
        Me.LabelUsuario.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.LabelUsuario.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelUsuario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelUsuario.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelUsuario.Location = New System.Drawing.Point(272, 16)
        Me.LabelUsuario.Multiline = True
        Me.LabelUsuario.Name = "LabelUsuario"
        Me.LabelUsuario.ReadOnly = True
        Me.LabelUsuario.ResourceKeyForTooltip = Nothing
        Me.LabelUsuario.Size = New System.Drawing.Size(56, 20)
        Me.LabelUsuario.TabIndex = 11
        Me.LabelUsuario.TabStop = False
        Me.LabelUsuario.Text = ""
        '
        'cboUsuariosDelegacion
        '
        Me.cboUsuariosDelegacion.AutoComplete = False
        Me.cboUsuariosDelegacion.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.cboUsuariosDelegacion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.cboUsuariosDelegacion.DisplayMember = Nothing
        Me.cboUsuariosDelegacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboUsuariosDelegacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.cboUsuariosDelegacion.Location = New System.Drawing.Point(328, 16)
        Me.cboUsuariosDelegacion.Name = "cboUsuariosDelegacion"
        Me.cboUsuariosDelegacion.ResourceKeyForTooltip = Nothing
        Me.cboUsuariosDelegacion.Size = New System.Drawing.Size(112, 24)
        Me.cboUsuariosDelegacion.TabIndex = 10
        Me.cboUsuariosDelegacion.ValueMember = Nothing
        '
        'LabelFechaFinal
        '
        Me.LabelFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.LabelFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaFinal.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelFechaFinal.Location = New System.Drawing.Point(616, 16)
        Me.LabelFechaFinal.Multiline = True
        Me.LabelFechaFinal.Name = "LabelFechaFinal"
        Me.LabelFechaFinal.ReadOnly = True
        Me.LabelFechaFinal.ResourceKeyForTooltip = Nothing
        Me.LabelFechaFinal.Size = New System.Drawing.Size(48, 20)
        Me.LabelFechaFinal.TabIndex = 9
        Me.LabelFechaFinal.TabStop = False
        Me.LabelFechaFinal.Text = ""
        '
        'LabelFechaInicial
        '
        Me.LabelFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.LabelFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelFechaInicial.Location = New System.Drawing.Point(448, 16)
        Me.LabelFechaInicial.Multiline = True
        Me.LabelFechaInicial.Name = "LabelFechaInicial"
        Me.LabelFechaInicial.ReadOnly = True
        Me.LabelFechaInicial.ResourceKeyForTooltip = Nothing
        Me.LabelFechaInicial.Size = New System.Drawing.Size(56, 20)
        Me.LabelFechaInicial.TabIndex = 8
        Me.LabelFechaInicial.TabStop = False
        Me.LabelFechaInicial.Text = ""
        '
        'WinDateTimePickerFechaEntradaF
        '
        Me.WinDateTimePickerFechaEntradaF.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.WinDateTimePickerFechaEntradaF.Checked = False
        Me.WinDateTimePickerFechaEntradaF.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaF.CustomFormat = "dd/MM/yyyy"
        Me.WinDateTimePickerFechaEntradaF.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaEntradaF.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.WinDateTimePickerFechaEntradaF.Location = New System.Drawing.Point(664, 16)
        Me.WinDateTimePickerFechaEntradaF.Name = "WinDateTimePickerFechaEntradaF"
        Me.WinDateTimePickerFechaEntradaF.ShowCheckBox = True
        Me.WinDateTimePickerFechaEntradaF.Size = New System.Drawing.Size(110, 24)
        Me.WinDateTimePickerFechaEntradaF.TabIndex = 7
        '
        'WinDateTimePickerFechaEntradaI
        '
        Me.WinDateTimePickerFechaEntradaI.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.WinDateTimePickerFechaEntradaI.Checked = False
        Me.WinDateTimePickerFechaEntradaI.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaI.CustomFormat = "dd/MM/yyyy"
        Me.WinDateTimePickerFechaEntradaI.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaEntradaI.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.WinDateTimePickerFechaEntradaI.Location = New System.Drawing.Point(504, 16)
        Me.WinDateTimePickerFechaEntradaI.Name = "WinDateTimePickerFechaEntradaI"
        Me.WinDateTimePickerFechaEntradaI.ShowCheckBox = True
        Me.WinDateTimePickerFechaEntradaI.Size = New System.Drawing.Size(110, 24)
        Me.WinDateTimePickerFechaEntradaI.TabIndex = 6
        '
        'PanelIzq
        '
        Me.PanelIzq.Controls.Add(Me.treeViewColas)
        Me.PanelIzq.Controls.Add(Me.Splitter1)
        Me.PanelIzq.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelIzq.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelIzq.Location = New System.Drawing.Point(0, 56)
        Me.PanelIzq.Name = "PanelIzq"
        Me.PanelIzq.Size = New System.Drawing.Size(285, 582)
        Me.PanelIzq.TabIndex = 8
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(0, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(8, 582)
        Me.Splitter1.TabIndex = 12
        Me.Splitter1.TabStop = False
        '
        'PanelDrcha
        '
        Me.PanelDrcha.Controls.Add(Me.lvwElementosColas)
        Me.PanelDrcha.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDrcha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelDrcha.Location = New System.Drawing.Point(293, 57)
        Me.PanelDrcha.Name = "PanelDrcha"
        Me.PanelDrcha.Size = New System.Drawing.Size(491, 581)
        Me.PanelDrcha.TabIndex = 9
        '
        'lvwElementosColas
        '
        Me.lvwElementosColas.AllowColumnReorder = True
        Me.lvwElementosColas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwElementosColas.FullRowSelect = True
        Me.lvwElementosColas.HideSelection = False
        Me.lvwElementosColas.Location = New System.Drawing.Point(0, 0)
        Me.lvwElementosColas.Name = "lvwElementosColas"
        Me.lvwElementosColas.ResourceKeyForToolTip = Nothing
        Me.lvwElementosColas.ShowHandCursor = False
        Me.lvwElementosColas.Size = New System.Drawing.Size(491, 581)
        Me.lvwElementosColas.TabIndex = 0
        Me.lvwElementosColas.View = System.Windows.Forms.View.Details
        '
        'PanelTodo
        '
        Me.PanelTodo.Controls.Add(Me.PanelDrcha)
        Me.PanelTodo.Controls.Add(Me.SplitterMiddle)
        Me.PanelTodo.Controls.Add(Me.SplitterTop)
        Me.PanelTodo.Controls.Add(Me.PanelIzq)
        Me.PanelTodo.Controls.Add(Me.PanelTop)
        Me.PanelTodo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelTodo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelTodo.Location = New System.Drawing.Point(0, 0)
        Me.PanelTodo.Name = "PanelTodo"
        Me.PanelTodo.Size = New System.Drawing.Size(784, 638)
        Me.PanelTodo.TabIndex = 10
        '
        'SplitterMiddle
        '
        Me.SplitterMiddle.Location = New System.Drawing.Point(285, 57)
        Me.SplitterMiddle.Name = "SplitterMiddle"
        Me.SplitterMiddle.Size = New System.Drawing.Size(8, 581)
        Me.SplitterMiddle.TabIndex = 11
        Me.SplitterMiddle.TabStop = False
        '
        'SplitterTop
        '
        Me.SplitterTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterTop.Enabled = False
        Me.SplitterTop.Location = New System.Drawing.Point(285, 56)
        Me.SplitterTop.Name = "SplitterTop"
        Me.SplitterTop.Size = New System.Drawing.Size(499, 1)
        Me.SplitterTop.TabIndex = 10
        Me.SplitterTop.TabStop = False
        '
        'PanelBottom
        '
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelBottom.Location = New System.Drawing.Point(0, 638)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(784, 16)
        Me.PanelBottom.TabIndex = 12
        '
        'FormColasTrabajo
        '
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(816, 654)
        Me.Controls.Add(Me.PanelTodo)
        Me.Controls.Add(Me.PanelBottom)
        Me.Name = "FormColasTrabajo"
        Me.Text = "FormColas"
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.PanelTodo, 0)
        Me.PanelTop.ResumeLayout(False)
        Me.PanelIzq.ResumeLayout(False)
        Me.PanelDrcha.ResumeLayout(False)
        Me.PanelTodo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
