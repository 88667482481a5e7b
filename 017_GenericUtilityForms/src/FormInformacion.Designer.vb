<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormInformacion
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormInformacion))
        Me.LabelTitulo = New Gui.Forms.WinLabel()
        Me.WebBrowserInfo = New System.Windows.Forms.WebBrowser()
        Me.chkNoVolverMostrar = New Gui.Forms.WinCheckBox()
        Me.btnAceptar = New Gui.Forms.WinButton()
        Me.WinPanelWebBrowser = New Gui.Forms.WinPanel()
        Me.GridInformacion = New System.Windows.Forms.DataGridView()
        Me.Imagen = New System.Windows.Forms.DataGridViewImageColumn()
        Me.btnCancelar = New Gui.Forms.WinButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PictInfo = New Gui.Forms.WinPictureBox()
        Me.PanelCabecera = New System.Windows.Forms.Panel()
        Me.WinPanelWebBrowser.SuspendLayout()
        CType(Me.GridInformacion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.PictInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelTitulo
        '
        Me.LabelTitulo.AllowChangeColor = False
        Me.LabelTitulo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelTitulo.BackColor = System.Drawing.SystemColors.Window
        Me.LabelTitulo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelTitulo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitulo.Location = New System.Drawing.Point(11, 29)
        Me.LabelTitulo.Multiline = True
        Me.LabelTitulo.Name = "LabelTitulo"
        Me.LabelTitulo.ReadOnly = True
        Me.LabelTitulo.ResourceKeyForTooltip = Nothing
        Me.LabelTitulo.Size = New System.Drawing.Size(574, 34)
        Me.LabelTitulo.TabIndex = 2
        Me.LabelTitulo.TabStop = False
        Me.LabelTitulo.Text = "Título "
        '
        'WebBrowserInfo
        '
        Me.WebBrowserInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.WebBrowserInfo.Location = New System.Drawing.Point(0, 0)
        Me.WebBrowserInfo.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowserInfo.Name = "WebBrowserInfo"
        Me.WebBrowserInfo.ScrollBarsEnabled = False
        Me.WebBrowserInfo.Size = New System.Drawing.Size(608, 367)
        Me.WebBrowserInfo.TabIndex = 3
        '
        'chkNoVolverMostrar
        '
        Me.chkNoVolverMostrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkNoVolverMostrar.AutoSize = True
        Me.chkNoVolverMostrar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkNoVolverMostrar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.chkNoVolverMostrar.Location = New System.Drawing.Point(14, 448)
        Me.chkNoVolverMostrar.Name = "chkNoVolverMostrar"
        Me.chkNoVolverMostrar.ResourceKeyForTooltip = Nothing
        Me.chkNoVolverMostrar.Size = New System.Drawing.Size(239, 22)
        Me.chkNoVolverMostrar.TabIndex = 4
        Me.chkNoVolverMostrar.Text = "No volver a mostrar este mensaje"
        Me.chkNoVolverMostrar.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnAceptar.Location = New System.Drawing.Point(271, 471)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.ResourceKeyForBgImage = Nothing
        Me.btnAceptar.ResourceKeyForTooltip = Nothing
        Me.btnAceptar.Size = New System.Drawing.Size(90, 22)
        Me.btnAceptar.TabIndex = 5
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'WinPanelWebBrowser
        '
        Me.WinPanelWebBrowser.AllowChangeColor = False
        Me.WinPanelWebBrowser.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinPanelWebBrowser.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.WinPanelWebBrowser.Controls.Add(Me.GridInformacion)
        Me.WinPanelWebBrowser.Controls.Add(Me.WebBrowserInfo)
        Me.WinPanelWebBrowser.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPanelWebBrowser.Location = New System.Drawing.Point(12, 71)
        Me.WinPanelWebBrowser.Name = "WinPanelWebBrowser"
        Me.WinPanelWebBrowser.Size = New System.Drawing.Size(612, 371)
        Me.WinPanelWebBrowser.TabIndex = 6
        '
        'GridInformacion
        '
        Me.GridInformacion.AllowUserToAddRows = False
        Me.GridInformacion.AllowUserToDeleteRows = False
        Me.GridInformacion.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.GridInformacion.BackgroundColor = System.Drawing.Color.White
        Me.GridInformacion.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridInformacion.ColumnHeadersVisible = False
        Me.GridInformacion.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Imagen})
        Me.GridInformacion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridInformacion.Location = New System.Drawing.Point(0, 0)
        Me.GridInformacion.MultiSelect = False
        Me.GridInformacion.Name = "GridInformacion"
        Me.GridInformacion.RowHeadersVisible = False
        Me.GridInformacion.RowTemplate.DefaultCellStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridInformacion.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.GridInformacion.Size = New System.Drawing.Size(610, 369)
        Me.GridInformacion.TabIndex = 4
        Me.GridInformacion.Visible = False
        '
        'Imagen
        '
        Me.Imagen.HeaderText = ""
        Me.Imagen.Name = "Imagen"
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnCancelar.Location = New System.Drawing.Point(367, 471)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.ResourceKeyForBgImage = Nothing
        Me.btnCancelar.ResourceKeyForTooltip = Nothing
        Me.btnCancelar.Size = New System.Drawing.Size(90, 22)
        Me.btnCancelar.TabIndex = 7
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        Me.btnCancelar.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.PictInfo)
        Me.Panel1.Controls.Add(Me.LabelTitulo)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(638, 505)
        Me.Panel1.TabIndex = 8
        '
        'PictInfo
        '
        Me.PictInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictInfo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PictInfo.InitialImage = Nothing
        Me.PictInfo.Location = New System.Drawing.Point(591, 29)
        Me.PictInfo.Name = "PictInfo"
        Me.PictInfo.ResourceKeyForTooltip = Nothing
        Me.PictInfo.Size = New System.Drawing.Size(32, 32)
        Me.PictInfo.TabIndex = 3
        Me.PictInfo.TabStop = False
        '
        'PanelCabecera
        '
        Me.PanelCabecera.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelCabecera.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelCabecera.Location = New System.Drawing.Point(0, 0)
        Me.PanelCabecera.Name = "PanelCabecera"
        Me.PanelCabecera.Size = New System.Drawing.Size(638, 24)
        Me.PanelCabecera.TabIndex = 8
        '
        'FormInformacion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(638, 505)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.chkNoVolverMostrar)
        Me.Controls.Add(Me.WinPanelWebBrowser)
        Me.Controls.Add(Me.PanelCabecera)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        ' The form's .resx is not among the sources: without it the form keeps the default icon.
        Try
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormInformacion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Información"
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.PanelCabecera, 0)
        Me.Controls.SetChildIndex(Me.WinPanelWebBrowser, 0)
        Me.Controls.SetChildIndex(Me.chkNoVolverMostrar, 0)
        Me.Controls.SetChildIndex(Me.btnAceptar, 0)
        Me.Controls.SetChildIndex(Me.btnCancelar, 0)
        Me.WinPanelWebBrowser.ResumeLayout(False)
        CType(Me.GridInformacion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelTitulo As Gui.Forms.WinLabel
    Friend WithEvents WebBrowserInfo As System.Windows.Forms.WebBrowser
    Friend WithEvents chkNoVolverMostrar As Gui.Forms.WinCheckBox
    Friend WithEvents btnAceptar As Gui.Forms.WinButton
    Friend WithEvents WinPanelWebBrowser As Gui.Forms.WinPanel
    Friend WithEvents btnCancelar As Gui.Forms.WinButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PanelCabecera As System.Windows.Forms.Panel
    Friend WithEvents GridInformacion As System.Windows.Forms.DataGridView
    Friend WithEvents Imagen As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents PictInfo As Gui.Forms.WinPictureBox
End Class
