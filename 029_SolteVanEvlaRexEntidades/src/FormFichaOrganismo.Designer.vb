<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormFichaOrganismo
    Inherits Gui.Forms.WinForm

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

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormFichaOrganismo))
        Me.WinGroupBoxDirTelMails = New Gui.Forms.WinGroupBox
        Me.WinListViewMails = New Gui.Forms.WinListView
        Me.WinListViewTelefonos = New Gui.Forms.WinListView
        Me.WinListViewDomicilios = New Gui.Forms.WinListView
        Me.WinLabelMails = New Gui.Forms.WinLabel
        Me.WinLabelTelefonos = New Gui.Forms.WinLabel
        Me.WinLabelDirecciones = New Gui.Forms.WinLabel
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo
        Me.WinButtonCancelar = New Gui.Forms.WinButton
        Me.WinButtonAceptar = New Gui.Forms.WinButton
        Me.TablesManager1 = New Generic.DataManager.Client.TablesManager(Me.components)
        Me.UcDatosOrganismo = New SolteVan.EvlaRex.Entidades.UCDatosOrganismo
        Me.PrintPreviewDialogOrganismo = New System.Windows.Forms.PrintPreviewDialog
        Me.WinGroupBoxDirTelMails.SuspendLayout()
        Me.WinRoundPanel1.SuspendLayout()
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
        Me.WinGroupBoxDirTelMails.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinGroupBoxDirTelMails.Location = New System.Drawing.Point(14, 199)
        Me.WinGroupBoxDirTelMails.Name = "WinGroupBoxDirTelMails"
        Me.WinGroupBoxDirTelMails.Size = New System.Drawing.Size(716, 199)
        Me.WinGroupBoxDirTelMails.TabIndex = 4
        Me.WinGroupBoxDirTelMails.TabStop = False
        Me.WinGroupBoxDirTelMails.text = "Direcciones, teléfonos, mails "
        '
        'WinListViewMails
        '
        Me.WinListViewMails.AllowColumnReorder = True
        Me.WinListViewMails.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinListViewMails.FullRowSelect = True
        Me.WinListViewMails.Location = New System.Drawing.Point(367, 125)
        Me.WinListViewMails.Name = "WinListViewMails"
        Me.WinListViewMails.ResourceKeyForToolTip = Nothing
        Me.WinListViewMails.ShowHandCursor = False
        Me.WinListViewMails.Size = New System.Drawing.Size(337, 60)
        Me.WinListViewMails.TabIndex = 9
        Me.WinListViewMails.View = System.Windows.Forms.View.Details
        '
        'WinListViewTelefonos
        '
        Me.WinListViewTelefonos.AllowColumnReorder = True
        Me.WinListViewTelefonos.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinListViewTelefonos.FullRowSelect = True
        Me.WinListViewTelefonos.Location = New System.Drawing.Point(15, 125)
        Me.WinListViewTelefonos.Name = "WinListViewTelefonos"
        Me.WinListViewTelefonos.ResourceKeyForToolTip = Nothing
        Me.WinListViewTelefonos.ShowHandCursor = False
        Me.WinListViewTelefonos.Size = New System.Drawing.Size(337, 60)
        Me.WinListViewTelefonos.TabIndex = 8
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
        Me.WinListViewDomicilios.Size = New System.Drawing.Size(689, 58)
        Me.WinListViewDomicilios.TabIndex = 7
        Me.WinListViewDomicilios.View = System.Windows.Forms.View.Details
        '
        'WinLabelMails
        '
        Me.WinLabelMails.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelMails.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelMails.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinLabelMails.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelMails.Location = New System.Drawing.Point(367, 110)
        Me.WinLabelMails.Multiline = True
        Me.WinLabelMails.Name = "WinLabelMails"
        Me.WinLabelMails.ReadOnly = True
        Me.WinLabelMails.ResourceKeyForTooltip = Nothing
        Me.WinLabelMails.Size = New System.Drawing.Size(28, 13)
        Me.WinLabelMails.TabIndex = 4
        Me.WinLabelMails.TabStop = False
        Me.WinLabelMails.Text = "Mails"
        '
        'WinLabelTelefonos
        '
        Me.WinLabelTelefonos.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelTelefonos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTelefonos.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinLabelTelefonos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelTelefonos.Location = New System.Drawing.Point(15, 110)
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
        Me.WinLabelDirecciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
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
        Me.WinRoundPanel1.Location = New System.Drawing.Point(550, 156)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(171, 40)
        Me.WinRoundPanel1.TabIndex = 8
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(90, 8)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(75, 24)
        Me.WinButtonCancelar.TabIndex = 6
        Me.WinButtonCancelar.Text = "Cancelar"
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(8, 8)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(75, 24)
        Me.WinButtonAceptar.TabIndex = 5
        Me.WinButtonAceptar.Text = "Aceptar"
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
        'UcDatosOrganismo
        '
        Me.UcDatosOrganismo.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.UcDatosOrganismo.Location = New System.Drawing.Point(14, 9)
        Me.UcDatosOrganismo.Name = "UcDatosOrganismo"
        Me.UcDatosOrganismo.Size = New System.Drawing.Size(715, 140)
        Me.UcDatosOrganismo.TabIndex = 0
        '
        'PrintPreviewDialogOrganismo
        '
        Me.PrintPreviewDialogOrganismo.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogOrganismo.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogOrganismo.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialogOrganismo.Enabled = True
        ' The form's .resx is not among the sources: without it the form keeps the default icon.
        Try
            Me.PrintPreviewDialogOrganismo.Icon = CType(resources.GetObject("PrintPreviewDialogOrganismo.Icon"), System.Drawing.Icon)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
        Me.PrintPreviewDialogOrganismo.Location = New System.Drawing.Point(88, 60)
        Me.PrintPreviewDialogOrganismo.MinimumSize = New System.Drawing.Size(375, 250)
        Me.PrintPreviewDialogOrganismo.Name = "PrintPreviewDialogOrganismo"
        Me.PrintPreviewDialogOrganismo.TransparencyKey = System.Drawing.Color.Empty
        Me.PrintPreviewDialogOrganismo.Visible = False
        '
        'FormFichaOrganismo
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(802, 456)
        Me.Controls.Add(Me.UcDatosOrganismo)
        Me.Controls.Add(Me.WinGroupBoxDirTelMails)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Name = "FormFichaOrganismo"
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.WinGroupBoxDirTelMails, 0)
        Me.Controls.SetChildIndex(Me.UcDatosOrganismo, 0)
        Me.WinGroupBoxDirTelMails.ResumeLayout(False)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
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
    Friend WithEvents UcDatosOrganismo As UCDatosOrganismo
    Protected Friend WithEvents TablesManager1 As Generic.DataManager.Client.TablesManager
    Friend WithEvents PrintPreviewDialogOrganismo As System.Windows.Forms.PrintPreviewDialog
End Class
