<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSolicitarInformes
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    Friend WithEvents WinLabelInformesDisponibles As Gui.Forms.WinLabel
    Friend WithEvents WinRadioButtonDescargar As Gui.Forms.WinRadioButton
    Friend WithEvents WinRadioButtonCorreo As Gui.Forms.WinRadioButton
    Friend WithEvents WinLabelDireccion As Gui.Forms.WinLabel
    Friend WithEvents WinLabelNobreFichero As Gui.Forms.WinLabel
    Friend WithEvents TextDireccionCorreo As System.Windows.Forms.TextBox
    Friend WithEvents TextNombreFichero As System.Windows.Forms.TextBox
    Friend WithEvents WinLabelStandarNombreFichero As Gui.Forms.WinLabel
    Friend WithEvents WinLabelParametros As Gui.Forms.WinLabel
    Friend WithEvents WinDataGridParametros As Gui.Forms.WinDataGrid
    Friend WithEvents WinLabelGrupoInformes As Gui.Forms.WinLabel
    Friend WithEvents WinComboBoxGrupos As Gui.Forms.WinComboBox
    Friend WithEvents WinDataGridInformes As Gui.Forms.WinDataGrid

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridStyleInfo2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.WinLabelInformesDisponibles = New Gui.Forms.WinLabel
        Me.WinRadioButtonDescargar = New Gui.Forms.WinRadioButton
        Me.WinRadioButtonCorreo = New Gui.Forms.WinRadioButton
        Me.WinLabelDireccion = New Gui.Forms.WinLabel
        Me.WinLabelNobreFichero = New Gui.Forms.WinLabel
        Me.TextDireccionCorreo = New System.Windows.Forms.TextBox
        Me.TextNombreFichero = New System.Windows.Forms.TextBox
        Me.WinLabelStandarNombreFichero = New Gui.Forms.WinLabel
        Me.WinDataGridParametros = New Gui.Forms.WinDataGrid
        Me.WinLabelParametros = New Gui.Forms.WinLabel
        Me.WinLabelGrupoInformes = New Gui.Forms.WinLabel
        Me.WinComboBoxGrupos = New Gui.Forms.WinComboBox
        Me.WinDataGridInformes = New Gui.Forms.WinDataGrid
        CType(Me.WinDataGridParametros, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinDataGridInformes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WinLabelInformesDisponibles
        '
        Me.WinLabelInformesDisponibles.AllowChangeColor = False
        Me.WinLabelInformesDisponibles.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinLabelInformesDisponibles.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelInformesDisponibles.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelInformesDisponibles.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelInformesDisponibles.Location = New System.Drawing.Point(14, 50)
        Me.WinLabelInformesDisponibles.Multiline = True
        Me.WinLabelInformesDisponibles.Name = "WinLabelInformesDisponibles"
        Me.WinLabelInformesDisponibles.ReadOnly = True
        Me.WinLabelInformesDisponibles.ResourceKeyForTooltip = Nothing
        Me.WinLabelInformesDisponibles.Size = New System.Drawing.Size(406, 20)
        Me.WinLabelInformesDisponibles.TabIndex = 1
        Me.WinLabelInformesDisponibles.TabStop = False
        Me.WinLabelInformesDisponibles.Text = "Informes disponibles"
        '
        'WinRadioButtonDescargar
        '
        Me.WinRadioButtonDescargar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinRadioButtonDescargar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRadioButtonDescargar.Location = New System.Drawing.Point(15, 330)
        Me.WinRadioButtonDescargar.Name = "WinRadioButtonDescargar"
        Me.WinRadioButtonDescargar.ResourceKeyForTooltip = Nothing
        Me.WinRadioButtonDescargar.Size = New System.Drawing.Size(335, 25)
        Me.WinRadioButtonDescargar.TabIndex = 3
        Me.WinRadioButtonDescargar.Text = "Descargar y notificar"
        '
        'WinRadioButtonCorreo
        '
        Me.WinRadioButtonCorreo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinRadioButtonCorreo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRadioButtonCorreo.Location = New System.Drawing.Point(15, 360)
        Me.WinRadioButtonCorreo.Name = "WinRadioButtonCorreo"
        Me.WinRadioButtonCorreo.ResourceKeyForTooltip = Nothing
        Me.WinRadioButtonCorreo.Size = New System.Drawing.Size(335, 25)
        Me.WinRadioButtonCorreo.TabIndex = 4
        Me.WinRadioButtonCorreo.Text = "Recibir por correo"
        '
        'WinLabelDireccion
        '
        Me.WinLabelDireccion.AllowChangeColor = False
        Me.WinLabelDireccion.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinLabelDireccion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelDireccion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelDireccion.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelDireccion.Location = New System.Drawing.Point(15, 395)
        Me.WinLabelDireccion.Multiline = True
        Me.WinLabelDireccion.Name = "WinLabelDireccion"
        Me.WinLabelDireccion.ReadOnly = True
        Me.WinLabelDireccion.ResourceKeyForTooltip = Nothing
        Me.WinLabelDireccion.Size = New System.Drawing.Size(125, 17)
        Me.WinLabelDireccion.TabIndex = 5
        Me.WinLabelDireccion.TabStop = False
        Me.WinLabelDireccion.Text = "Dirección:"
        '
        'WinLabelNobreFichero
        '
        Me.WinLabelNobreFichero.AllowChangeColor = False
        Me.WinLabelNobreFichero.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinLabelNobreFichero.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNobreFichero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelNobreFichero.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelNobreFichero.Location = New System.Drawing.Point(15, 277)
        Me.WinLabelNobreFichero.Multiline = True
        Me.WinLabelNobreFichero.Name = "WinLabelNobreFichero"
        Me.WinLabelNobreFichero.ReadOnly = True
        Me.WinLabelNobreFichero.ResourceKeyForTooltip = Nothing
        Me.WinLabelNobreFichero.Size = New System.Drawing.Size(125, 17)
        Me.WinLabelNobreFichero.TabIndex = 6
        Me.WinLabelNobreFichero.TabStop = False
        Me.WinLabelNobreFichero.Text = "Nombre de fichero:"
        '
        'TextDireccionCorreo
        '
        Me.TextDireccionCorreo.Location = New System.Drawing.Point(140, 392)
        Me.TextDireccionCorreo.Name = "TextDireccionCorreo"
        Me.TextDireccionCorreo.Size = New System.Drawing.Size(230, 20)
        Me.TextDireccionCorreo.TabIndex = 7
        Me.TextDireccionCorreo.Text = ""
        '
        'TextNombreFichero
        '
        Me.TextNombreFichero.Location = New System.Drawing.Point(140, 275)
        Me.TextNombreFichero.Name = "TextNombreFichero"
        Me.TextNombreFichero.Size = New System.Drawing.Size(320, 20)
        Me.TextNombreFichero.TabIndex = 8
        Me.TextNombreFichero.Text = ""
        '
        'WinLabelStandarNombreFichero
        '
        Me.WinLabelStandarNombreFichero.AllowChangeColor = False
        Me.WinLabelStandarNombreFichero.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinLabelStandarNombreFichero.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelStandarNombreFichero.Enabled = False
        Me.WinLabelStandarNombreFichero.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.WinLabelStandarNombreFichero.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelStandarNombreFichero.Location = New System.Drawing.Point(140, 299)
        Me.WinLabelStandarNombreFichero.Multiline = True
        Me.WinLabelStandarNombreFichero.Name = "WinLabelStandarNombreFichero"
        Me.WinLabelStandarNombreFichero.ReadOnly = True
        Me.WinLabelStandarNombreFichero.ResourceKeyForTooltip = Nothing
        Me.WinLabelStandarNombreFichero.Size = New System.Drawing.Size(245, 17)
        Me.WinLabelStandarNombreFichero.TabIndex = 10
        Me.WinLabelStandarNombreFichero.TabStop = False
        Me.WinLabelStandarNombreFichero.Text = "NombreInforme_dd-mm-aaaa_hh-mm-ss"
        '
        'WinDataGridParametros
        '
        Me.WinDataGridParametros.AllowDragSelectedCols = True
        Me.WinDataGridParametros.AllowResizeToFit = False
        Me.WinDataGridParametros.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(64, 250, 188, 108)
        Me.WinDataGridParametros.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinDataGridParametros.EnableAddNew = False
        Me.WinDataGridParametros.ExtendedTextColumns = Nothing
        Me.WinDataGridParametros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDataGridParametros.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinDataGridParametros.HScrollBehavior = Syncfusion.Windows.Forms.Grid.GridScrollbarMode.Disabled
        Me.WinDataGridParametros.Location = New System.Drawing.Point(470, 75)
        Me.WinDataGridParametros.Name = "WinDataGridParametros"
        Me.WinDataGridParametros.Properties.BackgroundColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinDataGridParametros.ResourceKeyForTooltip = Nothing
        Me.WinDataGridParametros.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.WinDataGridParametros.ShowHandCursor = False
        Me.WinDataGridParametros.ShowPopUpForText = False
        Me.WinDataGridParametros.Size = New System.Drawing.Size(325, 165)
        Me.WinDataGridParametros.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.None
        Me.WinDataGridParametros.TabIndex = 11
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 10.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.WinDataGridParametros.TableStyle = GridStyleInfo1
        Me.WinDataGridParametros.Text = "WinDataGrid1"
        Me.WinDataGridParametros.ThemesEnabled = True
        Me.WinDataGridParametros.VScrollBehavior = Syncfusion.Windows.Forms.Grid.GridScrollbarMode.Disabled
        '
        'WinLabelParametros
        '
        Me.WinLabelParametros.AllowChangeColor = False
        Me.WinLabelParametros.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinLabelParametros.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelParametros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelParametros.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelParametros.Location = New System.Drawing.Point(470, 50)
        Me.WinLabelParametros.Multiline = True
        Me.WinLabelParametros.Name = "WinLabelParametros"
        Me.WinLabelParametros.ReadOnly = True
        Me.WinLabelParametros.ResourceKeyForTooltip = Nothing
        Me.WinLabelParametros.Size = New System.Drawing.Size(300, 17)
        Me.WinLabelParametros.TabIndex = 12
        Me.WinLabelParametros.TabStop = False
        Me.WinLabelParametros.Text = "Parametros"
        '
        'WinLabelGrupoInformes
        '
        Me.WinLabelGrupoInformes.AllowChangeColor = False
        Me.WinLabelGrupoInformes.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinLabelGrupoInformes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelGrupoInformes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelGrupoInformes.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelGrupoInformes.Location = New System.Drawing.Point(15, 23)
        Me.WinLabelGrupoInformes.Multiline = True
        Me.WinLabelGrupoInformes.Name = "WinLabelGrupoInformes"
        Me.WinLabelGrupoInformes.ReadOnly = True
        Me.WinLabelGrupoInformes.ResourceKeyForTooltip = Nothing
        Me.WinLabelGrupoInformes.Size = New System.Drawing.Size(117, 17)
        Me.WinLabelGrupoInformes.TabIndex = 13
        Me.WinLabelGrupoInformes.TabStop = False
        Me.WinLabelGrupoInformes.Text = "Grupo Informes:"
        '
        'WinComboBoxGrupos
        '
        Me.WinComboBoxGrupos.AllowChangeColor = False
        Me.WinComboBoxGrupos.AutoComplete = False
        Me.WinComboBoxGrupos.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinComboBoxGrupos.DisplayMember = Nothing
        Me.WinComboBoxGrupos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxGrupos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxGrupos.Location = New System.Drawing.Point(140, 18)
        Me.WinComboBoxGrupos.Name = "WinComboBoxGrupos"
        Me.WinComboBoxGrupos.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxGrupos.Size = New System.Drawing.Size(165, 24)
        Me.WinComboBoxGrupos.TabIndex = 14
        Me.WinComboBoxGrupos.ValueMember = Nothing
        '
        'WinDataGridInformes
        '
        Me.WinDataGridInformes.AllowDragSelectedCols = True
        Me.WinDataGridInformes.AllowResizeToFit = False
        Me.WinDataGridInformes.AllowSelection = Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Row
        Me.WinDataGridInformes.BackColor = System.Drawing.Color.FromArgb(244, 245, 240)
        Me.WinDataGridInformes.ControllerOptions = CType((((Syncfusion.Windows.Forms.Grid.GridControllerOptions.ClickCells Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.ResizeCells) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.SelectCells) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.DragColumnHeader), Syncfusion.Windows.Forms.Grid.GridControllerOptions)
        Me.WinDataGridInformes.ExtendedTextColumns = Nothing
        Me.WinDataGridInformes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDataGridInformes.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinDataGridInformes.Location = New System.Drawing.Point(14, 75)
        Me.WinDataGridInformes.Name = "WinDataGridInformes"
        Me.WinDataGridInformes.Properties.BackgroundColor = System.Drawing.Color.FromArgb(244, 245, 240)
        Me.WinDataGridInformes.ResourceKeyForTooltip = Nothing
        Me.WinDataGridInformes.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.WinDataGridInformes.ShowHandCursor = True
        Me.WinDataGridInformes.ShowPopUpForText = False
        Me.WinDataGridInformes.Size = New System.Drawing.Size(446, 165)
        Me.WinDataGridInformes.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.SingleClick
        Me.WinDataGridInformes.TabIndex = 15
        GridStyleInfo2.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo2.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo2.Font.Bold = False
        GridStyleInfo2.Font.Facename = "Tahoma"
        GridStyleInfo2.Font.Italic = False
        GridStyleInfo2.Font.Size = 10.0!
        GridStyleInfo2.Font.Strikeout = False
        GridStyleInfo2.Font.Underline = False
        Me.WinDataGridInformes.TableStyle = GridStyleInfo2
        Me.WinDataGridInformes.Text = "WinDataGrid1"
        Me.WinDataGridInformes.ThemesEnabled = True
        '
        'FormSolicitarInformes
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(959, 583)
        Me.Controls.Add(Me.WinDataGridInformes)
        Me.Controls.Add(Me.WinComboBoxGrupos)
        Me.Controls.Add(Me.WinLabelGrupoInformes)
        Me.Controls.Add(Me.WinLabelParametros)
        Me.Controls.Add(Me.WinDataGridParametros)
        Me.Controls.Add(Me.WinLabelStandarNombreFichero)
        Me.Controls.Add(Me.TextNombreFichero)
        Me.Controls.Add(Me.TextDireccionCorreo)
        Me.Controls.Add(Me.WinLabelNobreFichero)
        Me.Controls.Add(Me.WinLabelDireccion)
        Me.Controls.Add(Me.WinRadioButtonCorreo)
        Me.Controls.Add(Me.WinRadioButtonDescargar)
        Me.Controls.Add(Me.WinLabelInformesDisponibles)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FormSolicitarInformes"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FormSolicitarInformes"
        Me.Controls.SetChildIndex(Me.WinLabelInformesDisponibles, 0)
        Me.Controls.SetChildIndex(Me.WinRadioButtonDescargar, 0)
        Me.Controls.SetChildIndex(Me.WinRadioButtonCorreo, 0)
        Me.Controls.SetChildIndex(Me.WinLabelDireccion, 0)
        Me.Controls.SetChildIndex(Me.WinLabelNobreFichero, 0)
        Me.Controls.SetChildIndex(Me.TextDireccionCorreo, 0)
        Me.Controls.SetChildIndex(Me.TextNombreFichero, 0)
        Me.Controls.SetChildIndex(Me.WinLabelStandarNombreFichero, 0)
        Me.Controls.SetChildIndex(Me.WinDataGridParametros, 0)
        Me.Controls.SetChildIndex(Me.WinLabelParametros, 0)
        Me.Controls.SetChildIndex(Me.WinLabelGrupoInformes, 0)
        Me.Controls.SetChildIndex(Me.WinComboBoxGrupos, 0)
        Me.Controls.SetChildIndex(Me.WinDataGridInformes, 0)
        CType(Me.WinDataGridParametros, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinDataGridInformes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
