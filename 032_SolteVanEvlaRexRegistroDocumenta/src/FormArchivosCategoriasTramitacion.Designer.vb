<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormArchivosCategoriasTramitacion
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
        Me.GroupBoxTramite = New Gui.Forms.WinGroupBox
        Me.ComboBoxTipoDocumentacionEntregada = New Gui.Forms.WinComboBox
        Me.LabelTipoDocumentacion = New Gui.Forms.WinLabel
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.WinTextBoxObservaciones = New Gui.Forms.WinTextBox
        Me.WinLabelObservaciones = New Gui.Forms.WinLabel
        Me.checkboxAviso = New Gui.Forms.WinCheckBox
        Me.ListViewArchivos = New Gui.Forms.WinListView
        Me.IdTipo = New System.Windows.Forms.ColumnHeader
        Me.Tipo = New System.Windows.Forms.ColumnHeader
        Me.Archivo = New System.Windows.Forms.ColumnHeader
        Me.Fecha_Alta = New System.Windows.Forms.ColumnHeader
        Me.labelArchivos = New Gui.Forms.WinLabel
        Me.CheckedListBoxTiposRenuncia = New System.Windows.Forms.CheckedListBox
        Me.labelTipoRenunciaFuncion = New Gui.Forms.WinLabel
        Me.buttonGuardar = New Gui.Forms.WinButton
        Me.GroupBoxSubidaArchivos = New Gui.Forms.WinGroupBox
        Me.CheckBoxEstrDoc = New Gui.Forms.WinCheckBox
        Me.btnSubirArchivos = New Gui.Forms.WinButton
        Me.checkedListTiposArchivos = New System.Windows.Forms.CheckedListBox
        Me.ComboBoxEntidadTramite = New Gui.Forms.WinComboBox
        Me.labelEntidadTramitacion = New Gui.Forms.WinLabel
        Me.WinLabelDatosDeColegiadoPorWeb = New Gui.Forms.WinLabel
        Me.GroupBoxTramite.SuspendLayout()
        Me.GroupBoxSubidaArchivos.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxTramite
        '
        Me.GroupBoxTramite.AllowChangeColor = False
        Me.GroupBoxTramite.Controls.Add(Me.ComboBoxTipoDocumentacionEntregada)
        Me.GroupBoxTramite.Controls.Add(Me.LabelTipoDocumentacion)
        Me.GroupBoxTramite.Controls.Add(Me.buttonCancelar)
        Me.GroupBoxTramite.Controls.Add(Me.WinTextBoxObservaciones)
        Me.GroupBoxTramite.Controls.Add(Me.WinLabelObservaciones)
        Me.GroupBoxTramite.Controls.Add(Me.checkboxAviso)
        Me.GroupBoxTramite.Controls.Add(Me.ListViewArchivos)
        Me.GroupBoxTramite.Controls.Add(Me.labelArchivos)
        Me.GroupBoxTramite.Controls.Add(Me.CheckedListBoxTiposRenuncia)
        Me.GroupBoxTramite.Controls.Add(Me.labelTipoRenunciaFuncion)
        Me.GroupBoxTramite.Controls.Add(Me.buttonGuardar)
        Me.GroupBoxTramite.Controls.Add(Me.GroupBoxSubidaArchivos)
        Me.GroupBoxTramite.enabled = True
        Me.GroupBoxTramite.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxTramite.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxTramite.Location = New System.Drawing.Point(11, 45)
        Me.GroupBoxTramite.Name = "GroupBoxTramite"
        Me.GroupBoxTramite.Size = New System.Drawing.Size(808, 202)
        Me.GroupBoxTramite.TabIndex = 2
        Me.GroupBoxTramite.TabStop = False
        Me.GroupBoxTramite.text = "Tramite"
        Me.GroupBoxTramite.text = "Tramite"
        Me.GroupBoxTramite.UseLabelTitle = True
        '
        'ComboBoxTipoDocumentacionEntregada
        '
        Me.ComboBoxTipoDocumentacionEntregada.AllowChangeColor = False
        Me.ComboBoxTipoDocumentacionEntregada.AutoComplete = False
        Me.ComboBoxTipoDocumentacionEntregada.CurrentEditionMode = Gui.EditionModes.None
        Me.ComboBoxTipoDocumentacionEntregada.DisplayMember = Nothing
        Me.ComboBoxTipoDocumentacionEntregada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboBoxTipoDocumentacionEntregada.Items.AddRange(New Object() {"Obra non iniciada. Non se asume ningunha obra", "Entregarase certificación a maior brevidade", "Achégase certificación de obras asumidas"})
        Me.ComboBoxTipoDocumentacionEntregada.Location = New System.Drawing.Point(192, 113)
        Me.ComboBoxTipoDocumentacionEntregada.Name = "ComboBoxTipoDocumentacionEntregada"
        Me.ComboBoxTipoDocumentacionEntregada.ResourceKeyForTooltip = Nothing
        Me.ComboBoxTipoDocumentacionEntregada.Size = New System.Drawing.Size(323, 24)
        Me.ComboBoxTipoDocumentacionEntregada.TabIndex = 41
        Me.ComboBoxTipoDocumentacionEntregada.TextoPrimerElemento = ""
        Me.ComboBoxTipoDocumentacionEntregada.ValueMember = Nothing
        '
        'LabelTipoDocumentacion
        '
        Me.LabelTipoDocumentacion.AllowChangeColor = False
        Me.LabelTipoDocumentacion.BackColor = System.Drawing.SystemColors.Window
        Me.LabelTipoDocumentacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelTipoDocumentacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelTipoDocumentacion.Location = New System.Drawing.Point(16, 113)
        Me.LabelTipoDocumentacion.Multiline = True
        Me.LabelTipoDocumentacion.Name = "LabelTipoDocumentacion"
        Me.LabelTipoDocumentacion.ReadOnly = True
        Me.LabelTipoDocumentacion.ResourceKeyForTooltip = Nothing
        Me.LabelTipoDocumentacion.Size = New System.Drawing.Size(177, 20)
        Me.LabelTipoDocumentacion.TabIndex = 42
        Me.LabelTipoDocumentacion.TabStop = False
        Me.LabelTipoDocumentacion.Text = "Certificación obra ejecutada:"
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(653, 69)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(143, 22)
        Me.buttonCancelar.TabIndex = 40
        Me.buttonCancelar.Text = "Cancelar"
        '
        'WinTextBoxObservaciones
        '
        Me.WinTextBoxObservaciones.AllowChangeColor = False
        Me.WinTextBoxObservaciones.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxObservaciones.DecimalNumber = CType(0, Decimal)
        Me.WinTextBoxObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxObservaciones.Location = New System.Drawing.Point(192, 143)
        Me.WinTextBoxObservaciones.MaxLength = 7000
        Me.WinTextBoxObservaciones.Multiline = True
        Me.WinTextBoxObservaciones.Name = "WinTextBoxObservaciones"
        Me.WinTextBoxObservaciones.NumberOfDecimalDigits = 2
        Me.WinTextBoxObservaciones.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxObservaciones.Size = New System.Drawing.Size(323, 52)
        Me.WinTextBoxObservaciones.StoreDecimalNumber = False
        Me.WinTextBoxObservaciones.TabIndex = 36
        '
        'WinLabelObservaciones
        '
        Me.WinLabelObservaciones.AllowChangeColor = False
        Me.WinLabelObservaciones.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelObservaciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelObservaciones.Location = New System.Drawing.Point(16, 150)
        Me.WinLabelObservaciones.Multiline = True
        Me.WinLabelObservaciones.Name = "WinLabelObservaciones"
        Me.WinLabelObservaciones.ReadOnly = True
        Me.WinLabelObservaciones.ResourceKeyForTooltip = Nothing
        Me.WinLabelObservaciones.Size = New System.Drawing.Size(144, 20)
        Me.WinLabelObservaciones.TabIndex = 36
        Me.WinLabelObservaciones.TabStop = False
        Me.WinLabelObservaciones.Text = "Descripción del trabajo:"
        '
        'checkboxAviso
        '
        Me.checkboxAviso.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.checkboxAviso.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkboxAviso.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.checkboxAviso.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.checkboxAviso.Location = New System.Drawing.Point(521, 115)
        Me.checkboxAviso.Name = "checkboxAviso"
        Me.checkboxAviso.ResourceKeyForTooltip = Nothing
        Me.checkboxAviso.Size = New System.Drawing.Size(126, 20)
        Me.checkboxAviso.TabIndex = 37
        Me.checkboxAviso.Text = "Notificar renuncias"
        '
        'ListViewArchivos
        '
        Me.ListViewArchivos.AllowColumnReorder = True
        Me.ListViewArchivos.BackColor = System.Drawing.Color.White
        Me.ListViewArchivos.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.IdTipo, Me.Tipo, Me.Archivo, Me.Fecha_Alta})
        Me.ListViewArchivos.FullRowSelect = True
        Me.ListViewArchivos.GridLines = True
        Me.ListViewArchivos.Location = New System.Drawing.Point(16, 220)
        Me.ListViewArchivos.Name = "ListViewArchivos"
        Me.ListViewArchivos.ResourceKeyForToolTip = Nothing
        Me.ListViewArchivos.ShowHandCursor = False
        Me.ListViewArchivos.Size = New System.Drawing.Size(584, 136)
        Me.ListViewArchivos.TabIndex = 0
        Me.ListViewArchivos.UseCompatibleStateImageBehavior = False
        Me.ListViewArchivos.View = System.Windows.Forms.View.Details
        '
        'IdTipo
        '
        Me.IdTipo.Text = ""
        '
        'Tipo
        '
        Me.Tipo.Text = "Tipo"
        Me.Tipo.Width = 165
        '
        'Archivo
        '
        Me.Archivo.Text = "Archivo"
        Me.Archivo.Width = 250
        '
        'Fecha_Alta
        '
        Me.Fecha_Alta.Text = "Fecha Alta"
        Me.Fecha_Alta.Width = 136
        '
        'labelArchivos
        '
        Me.labelArchivos.AllowChangeColor = False
        Me.labelArchivos.BackColor = System.Drawing.SystemColors.Window
        Me.labelArchivos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelArchivos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelArchivos.Location = New System.Drawing.Point(16, 203)
        Me.labelArchivos.Multiline = True
        Me.labelArchivos.Name = "labelArchivos"
        Me.labelArchivos.ReadOnly = True
        Me.labelArchivos.ResourceKeyForTooltip = Nothing
        Me.labelArchivos.Size = New System.Drawing.Size(128, 20)
        Me.labelArchivos.TabIndex = 39
        Me.labelArchivos.TabStop = False
        Me.labelArchivos.Text = "Archivos:"
        '
        'CheckedListBoxTiposRenuncia
        '
        Me.CheckedListBoxTiposRenuncia.CheckOnClick = True
        Me.CheckedListBoxTiposRenuncia.ColumnWidth = 280
        Me.CheckedListBoxTiposRenuncia.Location = New System.Drawing.Point(16, 41)
        Me.CheckedListBoxTiposRenuncia.MultiColumn = True
        Me.CheckedListBoxTiposRenuncia.Name = "CheckedListBoxTiposRenuncia"
        Me.CheckedListBoxTiposRenuncia.Size = New System.Drawing.Size(631, 61)
        Me.CheckedListBoxTiposRenuncia.TabIndex = 36
        '
        'labelTipoRenunciaFuncion
        '
        Me.labelTipoRenunciaFuncion.AllowChangeColor = False
        Me.labelTipoRenunciaFuncion.BackColor = System.Drawing.SystemColors.Window
        Me.labelTipoRenunciaFuncion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipoRenunciaFuncion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTipoRenunciaFuncion.Location = New System.Drawing.Point(16, 23)
        Me.labelTipoRenunciaFuncion.Multiline = True
        Me.labelTipoRenunciaFuncion.Name = "labelTipoRenunciaFuncion"
        Me.labelTipoRenunciaFuncion.ReadOnly = True
        Me.labelTipoRenunciaFuncion.ResourceKeyForTooltip = Nothing
        Me.labelTipoRenunciaFuncion.Size = New System.Drawing.Size(128, 20)
        Me.labelTipoRenunciaFuncion.TabIndex = 38
        Me.labelTipoRenunciaFuncion.TabStop = False
        Me.labelTipoRenunciaFuncion.Text = "Tipo función"
        '
        'buttonGuardar
        '
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(653, 41)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(143, 22)
        Me.buttonGuardar.TabIndex = 37
        Me.buttonGuardar.Text = "Guardar tipo función"
        '
        'GroupBoxSubidaArchivos
        '
        Me.GroupBoxSubidaArchivos.AllowChangeColor = False
        Me.GroupBoxSubidaArchivos.Controls.Add(Me.CheckBoxEstrDoc)
        Me.GroupBoxSubidaArchivos.Controls.Add(Me.btnSubirArchivos)
        Me.GroupBoxSubidaArchivos.Controls.Add(Me.checkedListTiposArchivos)
        Me.GroupBoxSubidaArchivos.enabled = True
        Me.GroupBoxSubidaArchivos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxSubidaArchivos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxSubidaArchivos.Location = New System.Drawing.Point(606, 208)
        Me.GroupBoxSubidaArchivos.Name = "GroupBoxSubidaArchivos"
        Me.GroupBoxSubidaArchivos.Size = New System.Drawing.Size(196, 148)
        Me.GroupBoxSubidaArchivos.TabIndex = 1
        Me.GroupBoxSubidaArchivos.TabStop = False
        Me.GroupBoxSubidaArchivos.text = "Subir Archivos"
        Me.GroupBoxSubidaArchivos.text = "Subir Archivos"
        Me.GroupBoxSubidaArchivos.UseLabelTitle = True
        '
        'CheckBoxEstrDoc
        '
        Me.CheckBoxEstrDoc.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxEstrDoc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxEstrDoc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxEstrDoc.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxEstrDoc.Location = New System.Drawing.Point(99, 122)
        Me.CheckBoxEstrDoc.Name = "CheckBoxEstrDoc"
        Me.CheckBoxEstrDoc.ResourceKeyForTooltip = Nothing
        Me.CheckBoxEstrDoc.Size = New System.Drawing.Size(91, 20)
        Me.CheckBoxEstrDoc.TabIndex = 36
        Me.CheckBoxEstrDoc.Text = "De Estr. Docu."
        '
        'btnSubirArchivos
        '
        Me.btnSubirArchivos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSubirArchivos.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btnSubirArchivos.Location = New System.Drawing.Point(8, 124)
        Me.btnSubirArchivos.Name = "btnSubirArchivos"
        Me.btnSubirArchivos.ResourceKeyForBgImage = Nothing
        Me.btnSubirArchivos.ResourceKeyForTooltip = Nothing
        Me.btnSubirArchivos.Size = New System.Drawing.Size(85, 22)
        Me.btnSubirArchivos.TabIndex = 29
        Me.btnSubirArchivos.Text = "Anexar archivo"
        '
        'checkedListTiposArchivos
        '
        Me.checkedListTiposArchivos.CheckOnClick = True
        Me.checkedListTiposArchivos.Location = New System.Drawing.Point(8, 19)
        Me.checkedListTiposArchivos.Name = "checkedListTiposArchivos"
        Me.checkedListTiposArchivos.Size = New System.Drawing.Size(182, 99)
        Me.checkedListTiposArchivos.TabIndex = 28
        '
        'ComboBoxEntidadTramite
        '
        Me.ComboBoxEntidadTramite.AllowChangeColor = False
        Me.ComboBoxEntidadTramite.AutoComplete = False
        Me.ComboBoxEntidadTramite.CurrentEditionMode = Gui.EditionModes.None
        Me.ComboBoxEntidadTramite.DisplayMember = Nothing
        Me.ComboBoxEntidadTramite.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxEntidadTramite.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboBoxEntidadTramite.Location = New System.Drawing.Point(84, 19)
        Me.ComboBoxEntidadTramite.Name = "ComboBoxEntidadTramite"
        Me.ComboBoxEntidadTramite.ResourceKeyForTooltip = Nothing
        Me.ComboBoxEntidadTramite.Size = New System.Drawing.Size(515, 24)
        Me.ComboBoxEntidadTramite.TabIndex = 35
        Me.ComboBoxEntidadTramite.TextoPrimerElemento = ""
        Me.ComboBoxEntidadTramite.ValueMember = Nothing
        '
        'labelEntidadTramitacion
        '
        Me.labelEntidadTramitacion.AllowChangeColor = False
        Me.labelEntidadTramitacion.BackColor = System.Drawing.SystemColors.Window
        Me.labelEntidadTramitacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEntidadTramitacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEntidadTramitacion.Location = New System.Drawing.Point(13, 19)
        Me.labelEntidadTramitacion.Multiline = True
        Me.labelEntidadTramitacion.Name = "labelEntidadTramitacion"
        Me.labelEntidadTramitacion.ReadOnly = True
        Me.labelEntidadTramitacion.ResourceKeyForTooltip = Nothing
        Me.labelEntidadTramitacion.Size = New System.Drawing.Size(74, 20)
        Me.labelEntidadTramitacion.TabIndex = 2
        Me.labelEntidadTramitacion.TabStop = False
        Me.labelEntidadTramitacion.Text = "Colexiados:"
        '
        'WinLabelDatosDeColegiadoPorWeb
        '
        Me.WinLabelDatosDeColegiadoPorWeb.AllowChangeColor = False
        Me.WinLabelDatosDeColegiadoPorWeb.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelDatosDeColegiadoPorWeb.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelDatosDeColegiadoPorWeb.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelDatosDeColegiadoPorWeb.Location = New System.Drawing.Point(625, 19)
        Me.WinLabelDatosDeColegiadoPorWeb.Multiline = True
        Me.WinLabelDatosDeColegiadoPorWeb.Name = "WinLabelDatosDeColegiadoPorWeb"
        Me.WinLabelDatosDeColegiadoPorWeb.ReadOnly = True
        Me.WinLabelDatosDeColegiadoPorWeb.ResourceKeyForTooltip = Nothing
        Me.WinLabelDatosDeColegiadoPorWeb.Size = New System.Drawing.Size(182, 20)
        Me.WinLabelDatosDeColegiadoPorWeb.TabIndex = 41
        Me.WinLabelDatosDeColegiadoPorWeb.TabStop = False
        Me.WinLabelDatosDeColegiadoPorWeb.Text = "Datos introducidos por el col. "
        Me.WinLabelDatosDeColegiadoPorWeb.Visible = False
        '
        'FormArchivosCategoriasTramitacion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(831, 472)
        Me.Controls.Add(Me.WinLabelDatosDeColegiadoPorWeb)
        Me.Controls.Add(Me.GroupBoxTramite)
        Me.Controls.Add(Me.ComboBoxEntidadTramite)
        Me.Controls.Add(Me.labelEntidadTramitacion)
        Me.Name = "FormArchivosCategoriasTramitacion"
        Me.Text = "FormArchivosCategoriasTramitacion"
        Me.Controls.SetChildIndex(Me.labelEntidadTramitacion, 0)
        Me.Controls.SetChildIndex(Me.ComboBoxEntidadTramite, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxTramite, 0)
        Me.Controls.SetChildIndex(Me.WinLabelDatosDeColegiadoPorWeb, 0)
        Me.GroupBoxTramite.ResumeLayout(False)
        Me.GroupBoxTramite.PerformLayout()
        Me.GroupBoxSubidaArchivos.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBoxTramite As Gui.Forms.WinGroupBox
    Friend WithEvents ComboBoxEntidadTramite As Gui.Forms.WinComboBox
    Friend WithEvents labelEntidadTramitacion As Gui.Forms.WinLabel
    Friend WithEvents GroupBoxSubidaArchivos As Gui.Forms.WinGroupBox
    Friend WithEvents btnSubirArchivos As Gui.Forms.WinButton
    Friend WithEvents checkedListTiposArchivos As System.Windows.Forms.CheckedListBox
    Friend WithEvents ListViewArchivos As Gui.Forms.WinListView
    Friend WithEvents Tipo As System.Windows.Forms.ColumnHeader
    Friend WithEvents IdTipo As System.Windows.Forms.ColumnHeader
    Friend WithEvents Archivo As System.Windows.Forms.ColumnHeader
    Friend WithEvents Fecha_Alta As System.Windows.Forms.ColumnHeader
    Friend WithEvents CheckedListBoxTiposRenuncia As System.Windows.Forms.CheckedListBox
    Friend WithEvents buttonGuardar As Gui.Forms.WinButton
    Friend WithEvents labelTipoRenunciaFuncion As Gui.Forms.WinLabel
    Friend WithEvents labelArchivos As Gui.Forms.WinLabel
    Friend WithEvents CheckBoxEstrDoc As Gui.Forms.WinCheckBox
    Friend WithEvents checkboxAviso As Gui.Forms.WinCheckBox
    Friend WithEvents WinLabelObservaciones As Gui.Forms.WinLabel
    Protected Friend WithEvents WinTextBoxObservaciones As Gui.Forms.WinTextBox
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents WinLabelDatosDeColegiadoPorWeb As Gui.Forms.WinLabel
    Friend WithEvents ComboBoxTipoDocumentacionEntregada As Gui.Forms.WinComboBox
    Friend WithEvents LabelTipoDocumentacion As Gui.Forms.WinLabel
    Friend WithEvents WinMenuRefrescar As Gui.Forms.WinXPContextMenuItem
    Friend WithEvents WinMenuPegatina As Gui.Forms.WinXPContextMenuItem
    Friend WithEvents WinMenuIrAExpediente As Gui.Forms.WinXPContextMenuItem
    Friend WithEvents WinMenuIrADocumento As Gui.Forms.WinXPContextMenuItem
    Friend WithEvents WinMenuIrAIncidencias As Gui.Forms.WinXPContextMenuItem
    Friend WithEvents WinMenuEliminarArchivoTramite As Gui.Forms.WinXPContextMenuItem
    Friend WithEvents WinMenuAvisos As Gui.Forms.WinXPContextMenuItem
    Friend WithEvents WinMenuRevisionAdm As Gui.Forms.WinXPContextMenuItem
    Friend WithEvents WinMenuPonerEnTramite As Gui.Forms.WinXPContextMenuItem
    Friend WithEvents WinMenuEliminarArchivoVisado As Gui.Forms.WinXPContextMenuItem
    Friend WithEvents WinMenuEditar As Gui.Forms.WinXPContextMenuItem
    Friend WithEvents WinMenuDocumentacion As Gui.Forms.WinXPContextMenuItem

End Class
