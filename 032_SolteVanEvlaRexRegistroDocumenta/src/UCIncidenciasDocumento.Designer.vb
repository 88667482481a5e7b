<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UCIncidenciasDocumento
    Inherits Gui.Forms.WinUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents ListViewIncidencias As Gui.Forms.WinListView
	Friend WithEvents ImageListIncidencias As System.Windows.Forms.ImageList
    Friend WithEvents LabelDocumentoRetenido As Gui.Forms.WinLabel
    Friend WithEvents PictureDocumentoRetenido As Gui.Forms.WinPictureBox
    Friend WithEvents ToolTipIncidencia As System.Windows.Forms.ToolTip
    Protected Friend WithEvents btnEliminar As Gui.Forms.WinButton
    Protected Friend WithEvents btnDesactivar As Gui.Forms.WinButton
    Protected Friend WithEvents btnActivar As Gui.Forms.WinButton
    Protected Friend WithEvents btnZoom As Gui.Forms.WinButton

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ListViewIncidencias = New Gui.Forms.WinListView
        Me.ImageListIncidencias = New System.Windows.Forms.ImageList(Me.components)
        Me.LabelDocumentoRetenido = New Gui.Forms.WinLabel
        Me.PictureDocumentoRetenido = New Gui.Forms.WinPictureBox
        Me.btnEliminar = New Gui.Forms.WinButton
        Me.btnDesactivar = New Gui.Forms.WinButton
        Me.btnActivar = New Gui.Forms.WinButton
        Me.ToolTipIncidencia = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnZoom = New Gui.Forms.WinButton
        CType(Me.PictureDocumentoRetenido, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ListViewIncidencias
        '
        Me.ListViewIncidencias.AllowColumnReorder = True
        Me.ListViewIncidencias.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewIncidencias.AutoArrange = False
        Me.ListViewIncidencias.BackColor = System.Drawing.Color.White
        Me.ListViewIncidencias.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListViewIncidencias.FullRowSelect = True
        Me.ListViewIncidencias.Location = New System.Drawing.Point(1, 0)
        Me.ListViewIncidencias.Name = "ListViewIncidencias"
        Me.ListViewIncidencias.ResourceKeyForToolTip = Nothing
        Me.ListViewIncidencias.ShowHandCursor = False
        Me.ListViewIncidencias.Size = New System.Drawing.Size(439, 78)
        Me.ListViewIncidencias.TabIndex = 30
        Me.ListViewIncidencias.UseCompatibleStateImageBehavior = False
        Me.ListViewIncidencias.View = System.Windows.Forms.View.Details
        '
        'ImageListIncidencias
        '
        Me.ImageListIncidencias.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageListIncidencias.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListIncidencias.TransparentColor = System.Drawing.Color.Transparent
        '
        'LabelDocumentoRetenido
        '
        Me.LabelDocumentoRetenido.AllowChangeColor = False
        Me.LabelDocumentoRetenido.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelDocumentoRetenido.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelDocumentoRetenido.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelDocumentoRetenido.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelDocumentoRetenido.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelDocumentoRetenido.Location = New System.Drawing.Point(16, 82)
        Me.LabelDocumentoRetenido.Multiline = True
        Me.LabelDocumentoRetenido.Name = "LabelDocumentoRetenido"
        Me.LabelDocumentoRetenido.ReadOnly = True
        Me.LabelDocumentoRetenido.ResourceKeyForTooltip = Nothing
        Me.LabelDocumentoRetenido.Size = New System.Drawing.Size(173, 24)
        Me.LabelDocumentoRetenido.TabIndex = 187
        Me.LabelDocumentoRetenido.TabStop = False
        Me.LabelDocumentoRetenido.Text = "Pendiente de modificaciones técnicas (Retenido)"
        '
        'PictureDocumentoRetenido
        '
        Me.PictureDocumentoRetenido.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureDocumentoRetenido.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PictureDocumentoRetenido.Location = New System.Drawing.Point(4, 82)
        Me.PictureDocumentoRetenido.Name = "PictureDocumentoRetenido"
        Me.PictureDocumentoRetenido.ResourceKeyForTooltip = Nothing
        Me.PictureDocumentoRetenido.Size = New System.Drawing.Size(24, 24)
        Me.PictureDocumentoRetenido.TabIndex = 186
        Me.PictureDocumentoRetenido.TabStop = False
        '
        'btnEliminar
        '
        Me.btnEliminar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEliminar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnEliminar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnEliminar.Location = New System.Drawing.Point(308, 82)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.ResourceKeyForBgImage = Nothing
        Me.btnEliminar.ResourceKeyForTooltip = Nothing
        Me.btnEliminar.Size = New System.Drawing.Size(64, 24)
        Me.btnEliminar.TabIndex = 2
        Me.btnEliminar.Text = "Eliminar"
        '
        'btnDesactivar
        '
        Me.btnDesactivar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDesactivar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDesactivar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnDesactivar.Location = New System.Drawing.Point(242, 82)
        Me.btnDesactivar.Name = "btnDesactivar"
        Me.btnDesactivar.ResourceKeyForBgImage = Nothing
        Me.btnDesactivar.ResourceKeyForTooltip = Nothing
        Me.btnDesactivar.Size = New System.Drawing.Size(64, 24)
        Me.btnDesactivar.TabIndex = 1
        Me.btnDesactivar.Text = "Desactivar"
        '
        'btnActivar
        '
        Me.btnActivar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnActivar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnActivar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnActivar.Location = New System.Drawing.Point(176, 82)
        Me.btnActivar.Name = "btnActivar"
        Me.btnActivar.ResourceKeyForBgImage = Nothing
        Me.btnActivar.ResourceKeyForTooltip = Nothing
        Me.btnActivar.Size = New System.Drawing.Size(64, 24)
        Me.btnActivar.TabIndex = 0
        Me.btnActivar.Text = "Activar"
        '
        'ToolTipIncidencia
        '
        '
        'btnZoom
        '
        Me.btnZoom.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnZoom.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnZoom.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnZoom.Location = New System.Drawing.Point(376, 82)
        Me.btnZoom.Name = "btnZoom"
        Me.btnZoom.ResourceKeyForBgImage = Nothing
        Me.btnZoom.ResourceKeyForTooltip = Nothing
        Me.btnZoom.Size = New System.Drawing.Size(64, 24)
        Me.btnZoom.TabIndex = 188
        Me.btnZoom.Text = "Zoom"
        '
        'UCIncidenciasDocumento
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Controls.Add(Me.btnActivar)
        Me.Controls.Add(Me.btnZoom)
        Me.Controls.Add(Me.LabelDocumentoRetenido)
        Me.Controls.Add(Me.PictureDocumentoRetenido)
        Me.Controls.Add(Me.btnEliminar)
        Me.Controls.Add(Me.ListViewIncidencias)
        Me.Controls.Add(Me.btnDesactivar)
        Me.Name = "UCIncidenciasDocumento"
        Me.Size = New System.Drawing.Size(440, 112)
        CType(Me.PictureDocumentoRetenido, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
