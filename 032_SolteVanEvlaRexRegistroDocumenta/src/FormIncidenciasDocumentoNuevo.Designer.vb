Partial Class FormIncidenciasDocumentoNuevo
    Inherits Gui.Forms.WinForm

    'Overloads sub Dispose to free the resources 
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents labelIncidencia As Gui.Forms.WinLabel
    Friend WithEvents labelTextoIncidencia As Gui.Forms.WinLabel
    Friend WithEvents comboTreeIncidencia As Gui.Forms.WinComboTree
    Friend WithEvents labelIncidenciasSeleccionadas As Gui.Forms.WinLabel
    Protected Friend WithEvents panelBotonesIncidencias As PanelRedondo
    Friend WithEvents treeGrupos As Gui.Forms.WinTreeView
    Friend WithEvents panelTreeGrupos As System.Windows.Forms.Panel
    Friend WithEvents ImageListIconosGrupos As System.Windows.Forms.ImageList
    Friend WithEvents UcIncidenciasDocumento As UCIncidenciasDocumento
    Friend WithEvents UcCatalogoIncidencias As UCCatalogoIncidencias
    Protected Friend WithEvents panelBotones As PanelRedondo
    Protected Friend WithEvents btnAceptar As Gui.Forms.WinButton
    Protected Friend WithEvents btnCancelar As Gui.Forms.WinButton
    Friend WithEvents pictureConfirmacionAdm As Gui.Forms.WinPictureBox
    Friend WithEvents labelUsuarioRevisorAdm As Gui.Forms.WinLabel

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.pictureConfirmacionAdm = New Gui.Forms.WinPictureBox
        Me.labelUsuarioRevisorAdm = New Gui.Forms.WinLabel
        Me.treeGrupos = New Gui.Forms.WinTreeView
        Me.panelTreeGrupos = New System.Windows.Forms.Panel
        Me.panelBotonesIncidencias = New SolteVan.EvlaRex.PanelRedondo
        Me.btnCancelar = New Gui.Forms.WinButton
        Me.btnAceptar = New Gui.Forms.WinButton
        Me.ImageListIconosGrupos = New System.Windows.Forms.ImageList(Me.components)
        Me.UcIncidenciasDocumento = New SolteVan.EvlaRex.RegistroDocumental.UCIncidenciasDocumento
        Me.UcCatalogoIncidencias = New SolteVan.EvlaRex.RegistroDocumental.UCCatalogoIncidencias
        Me.panelTreeGrupos.SuspendLayout()
        Me.panelBotonesIncidencias.SuspendLayout()
        Me.SuspendLayout()
        '
        'pictureConfirmacionAdm
        '
        Me.pictureConfirmacionAdm.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pictureConfirmacionAdm.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureConfirmacionAdm.Location = New System.Drawing.Point(256, 264)
        Me.pictureConfirmacionAdm.Name = "pictureConfirmacionAdm"
        Me.pictureConfirmacionAdm.ResourceKeyForTooltip = Nothing
        Me.pictureConfirmacionAdm.Size = New System.Drawing.Size(24, 24)
        Me.pictureConfirmacionAdm.TabIndex = 250
        Me.pictureConfirmacionAdm.TabStop = False
        Me.pictureConfirmacionAdm.Visible = False
        '
        'labelUsuarioRevisorAdm
        '
        Me.labelUsuarioRevisorAdm.AllowChangeColor = False
        Me.labelUsuarioRevisorAdm.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelUsuarioRevisorAdm.BackColor = System.Drawing.SystemColors.Window
        Me.labelUsuarioRevisorAdm.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelUsuarioRevisorAdm.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelUsuarioRevisorAdm.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelUsuarioRevisorAdm.Location = New System.Drawing.Point(280, 264)
        Me.labelUsuarioRevisorAdm.Multiline = True
        Me.labelUsuarioRevisorAdm.Name = "labelUsuarioRevisorAdm"
        Me.labelUsuarioRevisorAdm.ReadOnly = True
        Me.labelUsuarioRevisorAdm.ResourceKeyForTooltip = Nothing
        Me.labelUsuarioRevisorAdm.Size = New System.Drawing.Size(380, 24)
        Me.labelUsuarioRevisorAdm.TabIndex = 249
        Me.labelUsuarioRevisorAdm.TabStop = False
        Me.labelUsuarioRevisorAdm.Text = "Revisado adm por"
        Me.labelUsuarioRevisorAdm.Visible = False
        '
        'treeGrupos
        '
        Me.treeGrupos.AllowChangeColor = False
        Me.treeGrupos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeGrupos.DescriptionColumn = ""
        Me.treeGrupos.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.treeGrupos.HideSelection = False
        Me.treeGrupos.HierarchyDataSet = Nothing
        Me.treeGrupos.IdColumn = ""
        Me.treeGrupos.ImageIndex = -1
        Me.treeGrupos.Location = New System.Drawing.Point(8, 8)
        Me.treeGrupos.Name = "treeGrupos"
        Me.treeGrupos.NodeImages = Nothing
        Me.treeGrupos.ParentIdColumn = ""
        Me.treeGrupos.ResourceKeyForTooltip = Nothing
        Me.treeGrupos.RootMode = Gui.Forms.WinTreeView.RootDescription.ChosenValueInTable
        Me.treeGrupos.RootNode = Nothing
        Me.treeGrupos.RootValue = Nothing
        Me.treeGrupos.SelectedImageIndex = -1
        Me.treeGrupos.Separator = "\"
        Me.treeGrupos.SeparatorAtBeginning = False
        Me.treeGrupos.ShowXMLRootNode = True
        Me.treeGrupos.Size = New System.Drawing.Size(216, 248)
        Me.treeGrupos.TabIndex = 11
        Me.treeGrupos.TableIndex = 0
        Me.treeGrupos.TableName = Nothing
        Me.treeGrupos.XMLHierarchyFile = ""
        Me.treeGrupos.XMLHierarchyText = ""
        Me.treeGrupos.XMLValueAttribute = ""
        '
        'panelTreeGrupos
        '
        Me.panelTreeGrupos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.panelTreeGrupos.Controls.Add(Me.treeGrupos)
        Me.panelTreeGrupos.Location = New System.Drawing.Point(8, 8)
        Me.panelTreeGrupos.Name = "panelTreeGrupos"
        Me.panelTreeGrupos.Size = New System.Drawing.Size(232, 264)
        Me.panelTreeGrupos.TabIndex = 10
        '
        'panelBotonesIncidencias
        '
        Me.panelBotonesIncidencias.AllowChangeColor = False
        Me.panelBotonesIncidencias.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelBotonesIncidencias.BackColor = System.Drawing.Color.Transparent
        Me.panelBotonesIncidencias.Controls.Add(Me.btnCancelar)
        Me.panelBotonesIncidencias.Controls.Add(Me.btnAceptar)
        Me.panelBotonesIncidencias.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotonesIncidencias.Location = New System.Drawing.Point(568, 258)
        Me.panelBotonesIncidencias.Name = "panelBotonesIncidencias"
        Me.panelBotonesIncidencias.Size = New System.Drawing.Size(168, 38)
        Me.panelBotonesIncidencias.TabIndex = 40
        '
        'btnCancelar
        '
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnCancelar.Location = New System.Drawing.Point(88, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.ResourceKeyForBgImage = Nothing
        Me.btnCancelar.ResourceKeyForTooltip = Nothing
        Me.btnCancelar.Size = New System.Drawing.Size(72, 24)
        Me.btnCancelar.TabIndex = 31
        Me.btnCancelar.Text = "Cancelar"
        '
        'btnAceptar
        '
        Me.btnAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.ResourceKeyForBgImage = Nothing
        Me.btnAceptar.ResourceKeyForTooltip = Nothing
        Me.btnAceptar.Size = New System.Drawing.Size(72, 24)
        Me.btnAceptar.TabIndex = 21
        Me.btnAceptar.Text = "Aceptar"
        '
        'ImageListIconosGrupos
        '
        Me.ImageListIconosGrupos.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListIconosGrupos.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListIconosGrupos.TransparentColor = System.Drawing.Color.Transparent
        '
        'UcIncidenciasDocumento
        '
        Me.UcIncidenciasDocumento.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcIncidenciasDocumento.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.UcIncidenciasDocumento.Idioma = CType(3, Short)
        Me.UcIncidenciasDocumento.Location = New System.Drawing.Point(248, 144)
        Me.UcIncidenciasDocumento.Name = "UcIncidenciasDocumento"
        Me.UcIncidenciasDocumento.Size = New System.Drawing.Size(490, 112)
        Me.UcIncidenciasDocumento.TabIndex = 62
        '
        'UcCatalogoIncidencias
        '
        Me.UcCatalogoIncidencias.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcCatalogoIncidencias.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.UcCatalogoIncidencias.Buscando = False
        Me.UcCatalogoIncidencias.Location = New System.Drawing.Point(248, 16)
        Me.UcCatalogoIncidencias.Name = "UcCatalogoIncidencias"
        Me.UcCatalogoIncidencias.Size = New System.Drawing.Size(498, 124)
        Me.UcCatalogoIncidencias.TabIndex = 80
        '
        'FormIncidenciasDocumentoNuevo
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(760, 302)
        Me.Controls.Add(Me.UcIncidenciasDocumento)
        Me.Controls.Add(Me.panelTreeGrupos)
        Me.Controls.Add(Me.UcCatalogoIncidencias)
        Me.Controls.Add(Me.panelBotonesIncidencias)
        Me.Controls.Add(Me.pictureConfirmacionAdm)
        Me.Controls.Add(Me.labelUsuarioRevisorAdm)
        Me.Name = "FormIncidenciasDocumentoNuevo"
        Me.Controls.SetChildIndex(Me.labelUsuarioRevisorAdm, 0)
        Me.Controls.SetChildIndex(Me.pictureConfirmacionAdm, 0)
        Me.Controls.SetChildIndex(Me.panelBotonesIncidencias, 0)
        Me.Controls.SetChildIndex(Me.panelTreeGrupos, 0)
        Me.Controls.SetChildIndex(Me.UcIncidenciasDocumento, 0)
        Me.panelTreeGrupos.ResumeLayout(False)
        Me.panelBotonesIncidencias.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
