<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormFirmantesArchivo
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

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Friend WithEvents WinLabelTitulo As Gui.Forms.WinLabel
    Friend WithEvents WinListViewFirmantes As Gui.Forms.WinListView
    Friend WithEvents WinButtonCerrar As Gui.Forms.WinButton
    Protected Friend WithEvents WinTextBoxFichero As Gui.Forms.WinTextBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WinLabelTitulo = New Gui.Forms.WinLabel
        Me.WinListViewFirmantes = New Gui.Forms.WinListView
        Me.WinButtonCerrar = New Gui.Forms.WinButton
        Me.WinTextBoxFichero = New Gui.Forms.WinTextBox
        Me.SuspendLayout()
        '
        'WinLabelTitulo
        '
        Me.WinLabelTitulo.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelTitulo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelTitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelTitulo.Location = New System.Drawing.Point(8, 8)
        Me.WinLabelTitulo.Multiline = True
        Me.WinLabelTitulo.Name = "WinLabelTitulo"
        Me.WinLabelTitulo.ReadOnly = True
        Me.WinLabelTitulo.ResourceKeyForTooltip = Nothing
        Me.WinLabelTitulo.Size = New System.Drawing.Size(128, 24)
        Me.WinLabelTitulo.TabIndex = 1
        Me.WinLabelTitulo.TabStop = False
        Me.WinLabelTitulo.Text = "WinLabel1"
        '
        'WinListViewFirmantes
        '
        Me.WinListViewFirmantes.AllowColumnReorder = True
        Me.WinListViewFirmantes.FullRowSelect = True
        Me.WinListViewFirmantes.Location = New System.Drawing.Point(8, 32)
        Me.WinListViewFirmantes.Name = "WinListViewFirmantes"
        Me.WinListViewFirmantes.ResourceKeyForToolTip = Nothing
        Me.WinListViewFirmantes.ShowHandCursor = False
        Me.WinListViewFirmantes.Size = New System.Drawing.Size(472, 136)
        Me.WinListViewFirmantes.TabIndex = 2
        Me.WinListViewFirmantes.View = System.Windows.Forms.View.Details
        '
        'WinButtonCerrar
        '
        Me.WinButtonCerrar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCerrar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCerrar.Location = New System.Drawing.Point(405, 176)
        Me.WinButtonCerrar.Name = "WinButtonCerrar"
        Me.WinButtonCerrar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCerrar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCerrar.Size = New System.Drawing.Size(75, 22)
        Me.WinButtonCerrar.TabIndex = 3
        Me.WinButtonCerrar.Text = "WinButton1"
        '
        'WinTextBoxFichero
        '
        Me.WinTextBoxFichero.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinTextBoxFichero.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxFichero.DecimalNumber = 0R
        Me.WinTextBoxFichero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxFichero.Location = New System.Drawing.Point(136, 8)
        Me.WinTextBoxFichero.MaxLength = 50
        Me.WinTextBoxFichero.Name = "WinTextBoxFichero"
        Me.WinTextBoxFichero.NumberOfDecimalDigits = 2
        Me.WinTextBoxFichero.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxFichero.Size = New System.Drawing.Size(328, 24)
        Me.WinTextBoxFichero.StoreDecimalNumber = False
        Me.WinTextBoxFichero.TabIndex = 5
        Me.WinTextBoxFichero.Text = ""
        '
        'FormFirmantesArchivo
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(490, 207)
        Me.Controls.Add(Me.WinTextBoxFichero)
        Me.Controls.Add(Me.WinButtonCerrar)
        Me.Controls.Add(Me.WinListViewFirmantes)
        Me.Controls.Add(Me.WinLabelTitulo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "FormFirmantesArchivo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FormFirmantesArchivo"
        Me.Controls.SetChildIndex(Me.WinLabelTitulo, 0)
        Me.Controls.SetChildIndex(Me.WinListViewFirmantes, 0)
        Me.Controls.SetChildIndex(Me.WinButtonCerrar, 0)
        Me.Controls.SetChildIndex(Me.WinTextBoxFichero, 0)
        Me.ResumeLayout(False)

    End Sub
End Class
