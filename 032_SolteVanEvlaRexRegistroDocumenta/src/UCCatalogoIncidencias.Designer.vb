Partial Class UCCatalogoIncidencias
    Inherits Gui.Forms.WinUserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Dim gridBaseStyle1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.gridIncidencias = New Gui.Forms.WinDataGrid
        Me.ImageListIncidencias = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTipIncidencia = New Gui.Forms.WinToolTip
        Me.ToolTipIncidenciaAux = New System.Windows.Forms.ToolTip(Me.components)
        Me.labelFiltro = New Gui.Forms.WinLabel
        Me.txtFiltro = New Gui.Forms.WinTextBox
        Me.lblPaginacion = New Gui.Forms.WinLabel
        Me.btnAnterior = New Gui.Forms.WinButton
        Me.btnSiguiente = New Gui.Forms.WinButton
        Me.labelPagina = New Gui.Forms.WinLabel
        CType(Me.gridIncidencias, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImageListIncidencias
        '
        Me.ImageListIncidencias.ImageSize = New System.Drawing.Size(12, 12)
        Me.ImageListIncidencias.TransparentColor = System.Drawing.Color.Transparent
        '
        'ToolTipIncidencia
        '
        Me.ToolTipIncidencia.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.ToolTipIncidencia.Location = New System.Drawing.Point(390, 645)
        Me.ToolTipIncidencia.Name = "ToolTipIncidencia"
        Me.ToolTipIncidencia.Size = New System.Drawing.Size(5, 5)
        Me.ToolTipIncidencia.TabIndex = 26
        Me.ToolTipIncidencia.Text = "WinToolTip1"
        Me.ToolTipIncidencia.Visible = False
        '
        'labelFiltro
        '
        Me.labelFiltro.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFiltro.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFiltro.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelFiltro.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFiltro.Location = New System.Drawing.Point(8, 2)
        Me.labelFiltro.Multiline = True
        Me.labelFiltro.Name = "labelFiltro"
        Me.labelFiltro.ReadOnly = True
        Me.labelFiltro.ResourceKeyForTooltip = Nothing
        Me.labelFiltro.Size = New System.Drawing.Size(120, 20)
        Me.labelFiltro.TabIndex = 21
        Me.labelFiltro.TabStop = False
        Me.labelFiltro.Text = ""
        Me.labelFiltro.Visible = False
        '
        'txtFiltro
        '
        Me.txtFiltro.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.txtFiltro.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtFiltro.DecimalNumber = CType(0, Double)
        Me.txtFiltro.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFiltro.Location = New System.Drawing.Point(128, 2)
        Me.txtFiltro.Name = "txtFiltro"
        Me.txtFiltro.NumberOfDecimalDigits = 2
        Me.txtFiltro.ResourceKeyForTooltip = Nothing
        Me.txtFiltro.Size = New System.Drawing.Size(288, 23)
        Me.txtFiltro.StoreDecimalNumber = False
        Me.txtFiltro.TabIndex = 22
        Me.txtFiltro.Text = ""
        Me.txtFiltro.Visible = False
        '
        'lblPaginacion
        '
        Me.lblPaginacion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPaginacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblPaginacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblPaginacion.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblPaginacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblPaginacion.Location = New System.Drawing.Point(286, 132)
        Me.lblPaginacion.Multiline = True
        Me.lblPaginacion.Name = "lblPaginacion"
        Me.lblPaginacion.ReadOnly = True
        Me.lblPaginacion.ResourceKeyForTooltip = Nothing
        Me.lblPaginacion.Size = New System.Drawing.Size(56, 20)
        Me.lblPaginacion.TabIndex = 25
        Me.lblPaginacion.TabStop = False
        Me.lblPaginacion.Text = ""
        '
        'btnAnterior
        '
        Me.btnAnterior.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAnterior.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAnterior.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnAnterior.Location = New System.Drawing.Point(152, 130)
        Me.btnAnterior.Name = "btnAnterior"
        Me.btnAnterior.ResourceKeyForBgImage = Nothing
        Me.btnAnterior.ResourceKeyForTooltip = Nothing
        Me.btnAnterior.Size = New System.Drawing.Size(72, 24)
        Me.btnAnterior.TabIndex = 20
        Me.btnAnterior.Text = "<< Anterior"
        '
        'btnSiguiente
        '
        Me.btnSiguiente.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSiguiente.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSiguiente.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnSiguiente.Location = New System.Drawing.Point(344, 130)
        Me.btnSiguiente.Name = "btnSiguiente"
        Me.btnSiguiente.ResourceKeyForBgImage = Nothing
        Me.btnSiguiente.ResourceKeyForTooltip = Nothing
        Me.btnSiguiente.Size = New System.Drawing.Size(72, 24)
        Me.btnSiguiente.TabIndex = 10
        Me.btnSiguiente.Text = "Seguinte >>"
        '
        'labelPagina
        '
        Me.labelPagina.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelPagina.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelPagina.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPagina.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.labelPagina.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPagina.Location = New System.Drawing.Point(232, 132)
        Me.labelPagina.Multiline = True
        Me.labelPagina.Name = "labelPagina"
        Me.labelPagina.ReadOnly = True
        Me.labelPagina.ResourceKeyForTooltip = Nothing
        Me.labelPagina.Size = New System.Drawing.Size(43, 20)
        Me.labelPagina.TabIndex = 26
        Me.labelPagina.TabStop = False
        Me.labelPagina.Text = ""
        '
        'gridIncidencias
        '
        Me.gridIncidencias.AllowDragSelectedCols = True
        Me.gridIncidencias.AllowResizeToFit = False
        Me.gridIncidencias.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.gridIncidencias.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridIncidencias.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridIncidencias.EnableAddNew = False
        Me.gridIncidencias.EnableRemove = False
        Me.gridIncidencias.ExtendedTextColumns = Nothing
        Me.gridIncidencias.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.gridIncidencias.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridIncidencias.Location = New System.Drawing.Point(2, 0)
        Me.gridIncidencias.Name = "gridIncidencias"
        Me.gridIncidencias.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridIncidencias.ResourceKeyForTooltip = Nothing
        Me.gridIncidencias.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.gridIncidencias.ShowHandCursor = False
        Me.gridIncidencias.ShowPopUpForText = False
        Me.gridIncidencias.Size = New System.Drawing.Size(415, 124)
        Me.gridIncidencias.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.gridIncidencias.TabIndex = 1
        gridBaseStyle1.CheckBoxOptions.CheckedValue = "1"
        gridBaseStyle1.CheckBoxOptions.UncheckedValue = "0"
        gridBaseStyle1.Font.Bold = False
        gridBaseStyle1.Font.Facename = "Tahoma"
        gridBaseStyle1.Font.Italic = False
        gridBaseStyle1.Font.Size = 8.0!
        gridBaseStyle1.Font.Strikeout = False
        gridBaseStyle1.Font.Underline = False
        Me.gridIncidencias.TableStyle = gridBaseStyle1
        Me.gridIncidencias.ThemesEnabled = True
        Me.gridIncidencias.TabStop = False
        '
        'UCCatalogoIncidencias
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Controls.Add(Me.labelPagina)
        Me.Controls.Add(Me.lblPaginacion)
        Me.Controls.Add(Me.btnAnterior)
        Me.Controls.Add(Me.btnSiguiente)
        Me.Controls.Add(Me.txtFiltro)
        Me.Controls.Add(Me.labelFiltro)
        Me.Controls.Add(Me.ToolTipIncidencia)
        Me.Controls.Add(Me.gridIncidencias)
        Me.Name = "UCCatalogoIncidencias"
        Me.Size = New System.Drawing.Size(424, 160)
        CType(Me.gridIncidencias, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents gridIncidencias As Gui.Forms.WinDataGrid
    Friend WithEvents ImageListIncidencias As System.Windows.Forms.ImageList
    Friend WithEvents ToolTipIncidencia As Gui.Forms.WinToolTip
    Friend WithEvents ToolTipIncidenciaAux As System.Windows.Forms.ToolTip
    Friend WithEvents frmEditorIncidencias As FormEditorIncidencias
    Friend WithEvents txtFiltro As Gui.Forms.WinTextBox
    Friend WithEvents labelFiltro As Gui.Forms.WinLabel
    Public WithEvents lblPaginacion As Gui.Forms.WinLabel
    Protected Friend WithEvents btnAnterior As Gui.Forms.WinButton
    Protected Friend WithEvents btnSiguiente As Gui.Forms.WinButton
    Public WithEvents labelPagina As Gui.Forms.WinLabel

End Class
