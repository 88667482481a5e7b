Partial Class FormFichaPersona

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents WinRoundPanel1 As SolteVan.EvlaRex.PanelRedondo
    Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Public WithEvents UcDatosPersona As SolteVan.EvlaRex.Entidades.UCDatosPersona
    Friend WithEvents UcDirecciones As SolteVan.EvlaRex.UCDirecciones
    Protected Friend WithEvents TablesManager1 As Generic.DataManager.Client.TablesManager
    Friend WithEvents PrintPreviewDialogPersona As System.Windows.Forms.PrintPreviewDialog

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormFichaPersona))
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo
        Me.WinButtonCancelar = New Gui.Forms.WinButton
        Me.WinButtonAceptar = New Gui.Forms.WinButton
        Me.TablesManager1 = New Generic.DataManager.Client.TablesManager(Me.components)
        Me.UcDatosPersona = New SolteVan.EvlaRex.Entidades.UCDatosPersona
        Me.UcDirecciones = New SolteVan.EvlaRex.UCDirecciones
        Me.PrintPreviewDialogPersona = New System.Windows.Forms.PrintPreviewDialog
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonAceptar)
        Me.WinRoundPanel1.Enabled = False
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(555, 181)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(161, 40)
        Me.WinRoundPanel1.TabIndex = 7
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(85, 8)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(70, 24)
        Me.WinButtonCancelar.TabIndex = 13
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
        Me.WinButtonAceptar.Size = New System.Drawing.Size(70, 24)
        Me.WinButtonAceptar.TabIndex = 12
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
        'UcDatosPersona
        '
        Me.UcDatosPersona.AllowChangeColor = False
        Me.UcDatosPersona.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.UcDatosPersona.Location = New System.Drawing.Point(15, 14)
        Me.UcDatosPersona.Name = "UcDatosPersona"
        Me.UcDatosPersona.Size = New System.Drawing.Size(715, 162)
        Me.UcDatosPersona.TabIndex = 0
        '
        'UcDirecciones
        '
        Me.UcDirecciones.AllowChangeColor = False
        Me.UcDirecciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.UcDirecciones.Location = New System.Drawing.Point(15, 225)
        Me.UcDirecciones.Name = "UcDirecciones"
        Me.UcDirecciones.Size = New System.Drawing.Size(715, 186)
        Me.UcDirecciones.TabIndex = 14
        '
        'PrintPreviewDialogPersona
        '
        Me.PrintPreviewDialogPersona.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogPersona.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogPersona.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialogPersona.Enabled = True
        ' The form's .resx is not among the sources: without it the form keeps the default icon.
        Try
            Me.PrintPreviewDialogPersona.Icon = CType(resources.GetObject("PrintPreviewDialogPersona.Icon"), System.Drawing.Icon)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
        Me.PrintPreviewDialogPersona.Name = "PrintPreviewDialogPersona"
        Me.PrintPreviewDialogPersona.Visible = False
        '
        'FormFichaPersona
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(742, 470)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.UcDirecciones)
        Me.Controls.Add(Me.UcDatosPersona)
        Me.Name = "FormFichaPersona"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.SetChildIndex(Me.UcDatosPersona, 0)
        Me.Controls.SetChildIndex(Me.UcDirecciones, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
