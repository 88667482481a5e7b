Partial Class UCDirecciones
    Inherits Gui.Forms.WinUserControl
    Implements Generic.Resources.IResourceKeys

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents WinGroupBoxDirTelMails As Gui.Forms.WinGroupBox
    Friend WithEvents WinListViewMails As Gui.Forms.WinListView
    Friend WithEvents WinListViewTelefonos As Gui.Forms.WinListView
    Friend WithEvents WinListViewDomicilios As Gui.Forms.WinListView
    Friend WithEvents WinLabelMails As Gui.Forms.WinLabel
    Friend WithEvents WinLabelTelefonos As Gui.Forms.WinLabel
    Friend WithEvents WinLabelDirecciones As Gui.Forms.WinLabel

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WinGroupBoxDirTelMails = New Gui.Forms.WinGroupBox()
        Me.WinListViewMails = New Gui.Forms.WinListView()
        Me.WinListViewTelefonos = New Gui.Forms.WinListView()
        Me.WinListViewDomicilios = New Gui.Forms.WinListView()
        Me.WinLabelMails = New Gui.Forms.WinLabel()
        Me.WinLabelTelefonos = New Gui.Forms.WinLabel()
        Me.WinLabelDirecciones = New Gui.Forms.WinLabel()
        Me.WinGroupBoxDirTelMails.SuspendLayout()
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
        Me.WinGroupBoxDirTelMails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WinGroupBoxDirTelMails.enabled = True
        Me.WinGroupBoxDirTelMails.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinGroupBoxDirTelMails.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinGroupBoxDirTelMails.Location = New System.Drawing.Point(0, 0)
        Me.WinGroupBoxDirTelMails.Name = "WinGroupBoxDirTelMails"
        Me.WinGroupBoxDirTelMails.Size = New System.Drawing.Size(605, 188)
        Me.WinGroupBoxDirTelMails.TabIndex = 8
        Me.WinGroupBoxDirTelMails.TabStop = False
        Me.WinGroupBoxDirTelMails.text = "Direcciones, teléfonos, mails "
        Me.WinGroupBoxDirTelMails.text = "Direcciones, teléfonos, mails "
        Me.WinGroupBoxDirTelMails.UseLabelTitle = True
        '
        'WinListViewMails
        '
        Me.WinListViewMails.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.WinListViewMails.AllowColumnReorder = True
        Me.WinListViewMails.BackColor = System.Drawing.Color.White
        Me.WinListViewMails.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinListViewMails.FullRowSelect = True
        Me.WinListViewMails.HoverSelection = True
        Me.WinListViewMails.Location = New System.Drawing.Point(307, 113)
        Me.WinListViewMails.Name = "WinListViewMails"
        Me.WinListViewMails.ResourceKeyForToolTip = Nothing
        Me.WinListViewMails.ShowHandCursor = True
        Me.WinListViewMails.Size = New System.Drawing.Size(289, 71)
        Me.WinListViewMails.TabIndex = 9
        Me.WinListViewMails.UseCompatibleStateImageBehavior = False
        Me.WinListViewMails.View = System.Windows.Forms.View.Details
        '
        'WinListViewTelefonos
        '
        Me.WinListViewTelefonos.AllowColumnReorder = True
        Me.WinListViewTelefonos.BackColor = System.Drawing.Color.White
        Me.WinListViewTelefonos.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinListViewTelefonos.FullRowSelect = True
        Me.WinListViewTelefonos.Location = New System.Drawing.Point(10, 113)
        Me.WinListViewTelefonos.Name = "WinListViewTelefonos"
        Me.WinListViewTelefonos.ResourceKeyForToolTip = Nothing
        Me.WinListViewTelefonos.ShowHandCursor = False
        Me.WinListViewTelefonos.Size = New System.Drawing.Size(287, 71)
        Me.WinListViewTelefonos.TabIndex = 8
        Me.WinListViewTelefonos.UseCompatibleStateImageBehavior = False
        Me.WinListViewTelefonos.View = System.Windows.Forms.View.Details
        '
        'WinListViewDomicilios
        '
        Me.WinListViewDomicilios.AllowColumnReorder = True
        Me.WinListViewDomicilios.BackColor = System.Drawing.Color.White
        Me.WinListViewDomicilios.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinListViewDomicilios.FullRowSelect = True
        Me.WinListViewDomicilios.Location = New System.Drawing.Point(10, 32)
        Me.WinListViewDomicilios.Name = "WinListViewDomicilios"
        Me.WinListViewDomicilios.ResourceKeyForToolTip = Nothing
        Me.WinListViewDomicilios.ShowHandCursor = False
        Me.WinListViewDomicilios.Size = New System.Drawing.Size(586, 71)
        Me.WinListViewDomicilios.TabIndex = 7
        Me.WinListViewDomicilios.UseCompatibleStateImageBehavior = False
        Me.WinListViewDomicilios.View = System.Windows.Forms.View.Details
        '
        'WinLabelMails
        '
        Me.WinLabelMails.AllowChangeColor = False
        Me.WinLabelMails.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelMails.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelMails.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinLabelMails.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelMails.Location = New System.Drawing.Point(307, 99)
        Me.WinLabelMails.Multiline = True
        Me.WinLabelMails.Name = "WinLabelMails"
        Me.WinLabelMails.ReadOnly = True
        Me.WinLabelMails.ResourceKeyForTooltip = Nothing
        Me.WinLabelMails.Size = New System.Drawing.Size(148, 14)
        Me.WinLabelMails.TabIndex = 4
        Me.WinLabelMails.TabStop = False
        Me.WinLabelMails.Text = "Mails"
        '
        'WinLabelTelefonos
        '
        Me.WinLabelTelefonos.AllowChangeColor = False
        Me.WinLabelTelefonos.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelTelefonos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTelefonos.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinLabelTelefonos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelTelefonos.Location = New System.Drawing.Point(10, 99)
        Me.WinLabelTelefonos.Multiline = True
        Me.WinLabelTelefonos.Name = "WinLabelTelefonos"
        Me.WinLabelTelefonos.ReadOnly = True
        Me.WinLabelTelefonos.ResourceKeyForTooltip = Nothing
        Me.WinLabelTelefonos.Size = New System.Drawing.Size(173, 14)
        Me.WinLabelTelefonos.TabIndex = 2
        Me.WinLabelTelefonos.TabStop = False
        Me.WinLabelTelefonos.Text = "Telefonos"
        '
        'WinLabelDirecciones
        '
        Me.WinLabelDirecciones.AllowChangeColor = False
        Me.WinLabelDirecciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelDirecciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelDirecciones.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinLabelDirecciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelDirecciones.Location = New System.Drawing.Point(10, 18)
        Me.WinLabelDirecciones.Multiline = True
        Me.WinLabelDirecciones.Name = "WinLabelDirecciones"
        Me.WinLabelDirecciones.ReadOnly = True
        Me.WinLabelDirecciones.ResourceKeyForTooltip = Nothing
        Me.WinLabelDirecciones.Size = New System.Drawing.Size(228, 13)
        Me.WinLabelDirecciones.TabIndex = 0
        Me.WinLabelDirecciones.TabStop = False
        Me.WinLabelDirecciones.Text = "Direcciones"
        '
        'UCDirecciones
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Controls.Add(Me.WinGroupBoxDirTelMails)
        Me.Name = "UCDirecciones"
        Me.Size = New System.Drawing.Size(605, 188)
        Me.WinGroupBoxDirTelMails.ResumeLayout(False)
        Me.WinGroupBoxDirTelMails.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
