Partial Public Class FormABMDocumentosSecre
    Inherits Gui.Forms.WinForm

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Panel1 As Gui.Forms.WinPanel
    Friend WithEvents radioShowCurrent As Gui.Forms.WinRadioButton
    Friend WithEvents radioShowDeleted As Gui.Forms.WinRadioButton
    Friend WithEvents btExpand As Gui.Forms.WinImageButton
    Friend WithEvents WinRoundPanel1 As SolteVan.EvlaRex.PanelRedondo
    Friend WithEvents btCancel As Gui.Forms.WinButton
    Friend WithEvents btRestore As Gui.Forms.WinButton
    Friend WithEvents btDelete As Gui.Forms.WinButton
    Friend WithEvents btCollapse As Gui.Forms.WinImageButton
    Friend WithEvents btRejectChanges As Gui.Forms.WinButton
    Friend WithEvents btAceptar As Gui.Forms.WinButton
    Friend WithEvents GridDocumentos As Gui.Forms.WinDataGrid
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridDocumentos_TableStyle As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridDocumentos = New Gui.Forms.WinDataGrid
        Me.Panel1 = New Gui.Forms.WinPanel
        Me.radioShowCurrent = New Gui.Forms.WinRadioButton
        Me.radioShowDeleted = New Gui.Forms.WinRadioButton
        Me.btExpand = New Gui.Forms.WinImageButton
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo
        Me.btCancel = New Gui.Forms.WinButton
        Me.btAceptar = New Gui.Forms.WinButton
        Me.btRestore = New Gui.Forms.WinButton
        Me.btDelete = New Gui.Forms.WinButton
        Me.btRejectChanges = New Gui.Forms.WinButton
        Me.btCollapse = New Gui.Forms.WinImageButton
        CType(Me.GridDocumentos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridDocumentos
        '
        Me.GridDocumentos.AllowDragSelectedCols = True
        Me.GridDocumentos.AllowResizeToFit = False
        Me.GridDocumentos.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(64, Byte), CType(250, Byte), CType(188, Byte), CType(108, Byte))
        Me.GridDocumentos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridDocumentos.BackColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.GridDocumentos.ExtendedTextColumns = Nothing
        Me.GridDocumentos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GridDocumentos.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.GridDocumentos.Location = New System.Drawing.Point(16, 32)
        Me.GridDocumentos.Name = "GridDocumentos"
        Me.GridDocumentos.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.GridDocumentos.ResourceKeyForTooltip = Nothing
        Me.GridDocumentos.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.[Default]
        Me.GridDocumentos.ShowHandCursor = False
        Me.GridDocumentos.ShowPopUpForText = False
        Me.GridDocumentos.Size = New System.Drawing.Size(744, 160)
        Me.GridDocumentos.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridDocumentos.TabIndex = 1
        GridDocumentos_TableStyle.CheckBoxOptions.CheckedValue = "1"
        GridDocumentos_TableStyle.CheckBoxOptions.UncheckedValue = "0"
        GridDocumentos_TableStyle.Font.Bold = False
        GridDocumentos_TableStyle.Font.Facename = "Tahoma"
        GridDocumentos_TableStyle.Font.Italic = False
        GridDocumentos_TableStyle.Font.Size = 10.0!
        GridDocumentos_TableStyle.Font.Strikeout = False
        GridDocumentos_TableStyle.Font.Underline = False
        Me.GridDocumentos.TableStyle = GridDocumentos_TableStyle
        Me.GridDocumentos.Text = "Documentos"
        Me.GridDocumentos.ThemesEnabled = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.Panel1.Controls.Add(Me.radioShowCurrent)
        Me.Panel1.Controls.Add(Me.radioShowDeleted)
        Me.Panel1.Controls.Add(Me.btExpand)
        Me.Panel1.Controls.Add(Me.WinRoundPanel1)
        Me.Panel1.Controls.Add(Me.btCollapse)
        Me.Panel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Panel1.Location = New System.Drawing.Point(16, 200)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(816, 72)
        Me.Panel1.TabIndex = 23
        '
        'radioShowCurrent
        '
        Me.radioShowCurrent.Checked = True
        Me.radioShowCurrent.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioShowCurrent.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioShowCurrent.Location = New System.Drawing.Point(8, 8)
        Me.radioShowCurrent.Name = "radioShowCurrent"
        Me.radioShowCurrent.ResourceKeyForTooltip = Nothing
        Me.radioShowCurrent.Size = New System.Drawing.Size(256, 24)
        Me.radioShowCurrent.TabIndex = 15
        Me.radioShowCurrent.TabStop = True
        Me.radioShowCurrent.Text = "Muestra Filas Vigentes"
        '
        'radioShowDeleted
        '
        Me.radioShowDeleted.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioShowDeleted.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioShowDeleted.Location = New System.Drawing.Point(272, 8)
        Me.radioShowDeleted.Name = "radioShowDeleted"
        Me.radioShowDeleted.ResourceKeyForTooltip = Nothing
        Me.radioShowDeleted.Size = New System.Drawing.Size(256, 24)
        Me.radioShowDeleted.TabIndex = 14
        Me.radioShowDeleted.Text = "Muestra Filas Borradas"
        '
        'btExpand
        '
        Me.btExpand.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btExpand.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btExpand.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btExpand.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.btExpand.Location = New System.Drawing.Point(712, 8)
        Me.btExpand.Name = "btExpand"
        Me.btExpand.ResourceKeyForImage = Nothing
        Me.btExpand.ResourceKeyForImageDown = Nothing
        Me.btExpand.ResourceKeyForImageOver = Nothing
        Me.btExpand.ResourceKeyForText = Nothing
        Me.btExpand.ResourceKeyForTooltip = Nothing
        Me.btExpand.Size = New System.Drawing.Size(64, 24)
        Me.btExpand.TabIndex = 0
        Me.btExpand.TabStop = False
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.btCancel)
        Me.WinRoundPanel1.Controls.Add(Me.btAceptar)
        Me.WinRoundPanel1.Controls.Add(Me.btRestore)
        Me.WinRoundPanel1.Controls.Add(Me.btDelete)
        Me.WinRoundPanel1.Controls.Add(Me.btRejectChanges)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(288, 32)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(536, 40)
        Me.WinRoundPanel1.TabIndex = 13
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btCancel.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btCancel.Location = New System.Drawing.Point(376, 8)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.ResourceKeyForBgImage = Nothing
        Me.btCancel.ResourceKeyForTooltip = Nothing
        Me.btCancel.Size = New System.Drawing.Size(112, 21)
        Me.btCancel.TabIndex = 13
        Me.btCancel.Text = "Cancelar"
        '
        'btAceptar
        '
        Me.btAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btAceptar.Location = New System.Drawing.Point(256, 8)
        Me.btAceptar.Name = "btAceptar"
        Me.btAceptar.ResourceKeyForBgImage = Nothing
        Me.btAceptar.ResourceKeyForTooltip = Nothing
        Me.btAceptar.Size = New System.Drawing.Size(112, 21)
        Me.btAceptar.TabIndex = 6
        Me.btAceptar.Text = "Salvar"
        '
        'btRestore
        '
        Me.btRestore.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btRestore.BackColor = System.Drawing.Color.Aqua
        Me.btRestore.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btRestore.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btRestore.Location = New System.Drawing.Point(136, 8)
        Me.btRestore.Name = "btRestore"
        Me.btRestore.ResourceKeyForBgImage = Nothing
        Me.btRestore.ResourceKeyForTooltip = Nothing
        Me.btRestore.Size = New System.Drawing.Size(112, 21)
        Me.btRestore.TabIndex = 12
        Me.btRestore.Text = "Restaurar Fila"
        Me.btRestore.Visible = False
        '
        'btDelete
        '
        Me.btDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btDelete.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btDelete.Location = New System.Drawing.Point(136, 8)
        Me.btDelete.Name = "btDelete"
        Me.btDelete.ResourceKeyForBgImage = Nothing
        Me.btDelete.ResourceKeyForTooltip = Nothing
        Me.btDelete.Size = New System.Drawing.Size(112, 21)
        Me.btDelete.TabIndex = 11
        Me.btDelete.Text = "Delete Row"
        '
        'btRejectChanges
        '
        Me.btRejectChanges.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btRejectChanges.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btRejectChanges.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btRejectChanges.Location = New System.Drawing.Point(16, 8)
        Me.btRejectChanges.Name = "btRejectChanges"
        Me.btRejectChanges.ResourceKeyForBgImage = Nothing
        Me.btRejectChanges.ResourceKeyForTooltip = Nothing
        Me.btRejectChanges.Size = New System.Drawing.Size(112, 21)
        Me.btRejectChanges.TabIndex = 2
        Me.btRejectChanges.Text = "Deshacer Cambios"
        '
        'btCollapse
        '
        Me.btCollapse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCollapse.BackColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.btCollapse.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btCollapse.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btCollapse.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btCollapse.Location = New System.Drawing.Point(712, 8)
        Me.btCollapse.Name = "btCollapse"
        Me.btCollapse.ResourceKeyForImage = Nothing
        Me.btCollapse.ResourceKeyForImageDown = Nothing
        Me.btCollapse.ResourceKeyForImageOver = Nothing
        Me.btCollapse.ResourceKeyForText = Nothing
        Me.btCollapse.ResourceKeyForTooltip = Nothing
        Me.btCollapse.Size = New System.Drawing.Size(64, 21)
        Me.btCollapse.TabIndex = 0
        Me.btCollapse.TabStop = False
        Me.btCollapse.Text = "Collapse"
        Me.btCollapse.Visible = False
        '
        'FormABMDocumentosSecre
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(800, 277)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.GridDocumentos)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FormABMDocumentosSecre"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ABM Documentos Secre_Registro"
        Me.Controls.SetChildIndex(Me.GridDocumentos, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        CType(Me.GridDocumentos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
