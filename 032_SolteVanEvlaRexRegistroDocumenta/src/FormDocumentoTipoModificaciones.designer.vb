Partial Class FormDocumentoTipoModificaciones
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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
    Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Friend WithEvents LabelTexto As Gui.Forms.WinLabel
    Friend WithEvents TreeModificaciones As WinControls.ListView.TreeListView
    Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WinButtonAceptar = New Gui.Forms.WinButton
        Me.WinButtonCancelar = New Gui.Forms.WinButton
        Me.LabelTexto = New Gui.Forms.WinLabel
        Me.TreeModificaciones = New WinControls.ListView.TreeListView
        Me.SuspendLayout()
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(682, 157)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(90, 25)
        Me.WinButtonAceptar.TabIndex = 2
        Me.WinButtonAceptar.Text = "Aceptar"
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.WinButtonCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(786, 157)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(90, 25)
        Me.WinButtonCancelar.TabIndex = 3
        Me.WinButtonCancelar.Text = "Cancelar"
        '
        'LabelTexto
        '
        Me.LabelTexto.AllowChangeColor = False
        Me.LabelTexto.BackColor = System.Drawing.SystemColors.Window
        Me.LabelTexto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelTexto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelTexto.Location = New System.Drawing.Point(13, 13)
        Me.LabelTexto.Multiline = True
        Me.LabelTexto.Name = "LabelTexto"
        Me.LabelTexto.ReadOnly = True
        Me.LabelTexto.ResourceKeyForTooltip = Nothing
        Me.LabelTexto.Size = New System.Drawing.Size(361, 20)
        Me.LabelTexto.TabIndex = 4
        Me.LabelTexto.TabStop = False
        Me.LabelTexto.Text = "Os cambios que se van a realizar na documentación visada:"
        '
        'TreeModificaciones
        '
        Me.TreeModificaciones.BorderVisible = False
        Me.TreeModificaciones.ColumnHeaderColor = System.Drawing.Color.Silver
        Me.TreeModificaciones.ColumnHeaderTipoBoton = True
        Me.TreeModificaciones.DefaultFolderImages = False
        Me.TreeModificaciones.DefaultImageIndex = -1
        Me.TreeModificaciones.DefaultSelectedImageIndex = -1
        Me.TreeModificaciones.Location = New System.Drawing.Point(12, 24)
        Me.TreeModificaciones.Name = "TreeModificaciones"
        Me.TreeModificaciones.Size = New System.Drawing.Size(864, 127)
        Me.TreeModificaciones.TabIndex = 242
        '
        'FormDocumentoTipoModificaciones
        '
        Me.AcceptButton = Me.WinButtonAceptar
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.WinButtonCancelar
        Me.ClientSize = New System.Drawing.Size(906, 190)
        Me.ControlBox = False
        Me.Controls.Add(Me.LabelTexto)
        Me.Controls.Add(Me.TreeModificaciones)
        Me.Controls.Add(Me.WinButtonCancelar)
        Me.Controls.Add(Me.WinButtonAceptar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FormDocumentoTipoModificaciones"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Entrada de datos"
        Me.Controls.SetChildIndex(Me.WinButtonAceptar, 0)
        Me.Controls.SetChildIndex(Me.WinButtonCancelar, 0)
        Me.Controls.SetChildIndex(Me.TreeModificaciones, 0)
        Me.Controls.SetChildIndex(Me.LabelTexto, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
