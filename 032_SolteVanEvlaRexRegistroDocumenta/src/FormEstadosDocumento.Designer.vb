Imports Gui.Forms
Partial Class FormEstadosDocumento
    Inherits Gui.Forms.WinForm

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Tipos_Estados_Documento As Gui.Forms.WinListBox
    Friend WithEvents Estados_Documento As Gui.Forms.WinListBox
    Friend WithEvents WinButtonAdd As Gui.Forms.WinButton
    Friend WithEvents WinButtonBorrar As Gui.Forms.WinButton
    Friend WithEvents WinLabelTodosEstados As Gui.Forms.WinLabel
    Friend WithEvents WinLabelEstadosDocumento As Gui.Forms.WinLabel
    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents btCancel As Gui.Forms.WinButton

    'Requerido por el Diseñador de Windows Forms
    'No se puede modificar con el Diseñador de Windows Forms. 
    'Utilice el Editor de código para modificarlo.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Tipos_Estados_Documento = New Gui.Forms.WinListBox()
        Me.Estados_Documento = New Gui.Forms.WinListBox()
        Me.WinButtonAdd = New Gui.Forms.WinButton()
        Me.WinButtonBorrar = New Gui.Forms.WinButton()
        Me.WinLabelTodosEstados = New Gui.Forms.WinLabel()
        Me.WinLabelEstadosDocumento = New Gui.Forms.WinLabel()
        Me.WinRoundPanel1 = New PanelRedondo()
        Me.btCancel = New Gui.Forms.WinButton()
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tipos_Estados_Documento
        '
        Me.Tipos_Estados_Documento.CheckedList = False
        Me.Tipos_Estados_Documento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Tipos_Estados_Documento.ItemHeight = 16
        Me.Tipos_Estados_Documento.Location = New System.Drawing.Point(10, 35)
        Me.Tipos_Estados_Documento.Name = "Tipos_Estados_Documento"
        Me.Tipos_Estados_Documento.ResourceKeyForTooltip = Nothing
        Me.Tipos_Estados_Documento.Size = New System.Drawing.Size(240, 356)
        Me.Tipos_Estados_Documento.TabIndex = 1
        '
        'Estados_Documento
        '
        Me.Estados_Documento.CheckedList = False
        Me.Estados_Documento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Estados_Documento.ItemHeight = 16
        Me.Estados_Documento.Location = New System.Drawing.Point(310, 35)
        Me.Estados_Documento.Name = "Estados_Documento"
        Me.Estados_Documento.ResourceKeyForTooltip = Nothing
        Me.Estados_Documento.Size = New System.Drawing.Size(445, 356)
        Me.Estados_Documento.TabIndex = 2
        '
        'WinButtonAdd
        '
        Me.WinButtonAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAdd.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAdd.Location = New System.Drawing.Point(255, 115)
        Me.WinButtonAdd.Name = "WinButtonAdd"
        Me.WinButtonAdd.ResourceKeyForBgImage = Nothing
        Me.WinButtonAdd.ResourceKeyForTooltip = Nothing
        Me.WinButtonAdd.Size = New System.Drawing.Size(49, 22)
        Me.WinButtonAdd.TabIndex = 4
        Me.WinButtonAdd.Text = ">"
        '
        'WinButtonBorrar
        '
        Me.WinButtonBorrar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonBorrar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonBorrar.Location = New System.Drawing.Point(255, 145)
        Me.WinButtonBorrar.Name = "WinButtonBorrar"
        Me.WinButtonBorrar.ResourceKeyForBgImage = Nothing
        Me.WinButtonBorrar.ResourceKeyForTooltip = Nothing
        Me.WinButtonBorrar.Size = New System.Drawing.Size(49, 22)
        Me.WinButtonBorrar.TabIndex = 5
        Me.WinButtonBorrar.Text = "<"
        '
        'WinLabelTodosEstados
        '
        Me.WinLabelTodosEstados.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelTodosEstados.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTodosEstados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelTodosEstados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelTodosEstados.Location = New System.Drawing.Point(10, 10)
        Me.WinLabelTodosEstados.Multiline = True
        Me.WinLabelTodosEstados.Name = "WinLabelTodosEstados"
        Me.WinLabelTodosEstados.ReadOnly = True
        Me.WinLabelTodosEstados.ResourceKeyForTooltip = Nothing
        Me.WinLabelTodosEstados.Size = New System.Drawing.Size(180, 25)
        Me.WinLabelTodosEstados.TabIndex = 6
        Me.WinLabelTodosEstados.TabStop = False
        Me.WinLabelTodosEstados.Text = "Todos los estados"
        '
        'WinLabelEstadosDocumento
        '
        Me.WinLabelEstadosDocumento.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelEstadosDocumento.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelEstadosDocumento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelEstadosDocumento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelEstadosDocumento.Location = New System.Drawing.Point(315, 10)
        Me.WinLabelEstadosDocumento.Multiline = True
        Me.WinLabelEstadosDocumento.Name = "WinLabelEstadosDocumento"
        Me.WinLabelEstadosDocumento.ReadOnly = True
        Me.WinLabelEstadosDocumento.ResourceKeyForTooltip = Nothing
        Me.WinLabelEstadosDocumento.Size = New System.Drawing.Size(200, 24)
        Me.WinLabelEstadosDocumento.TabIndex = 7
        Me.WinLabelEstadosDocumento.TabStop = False
        Me.WinLabelEstadosDocumento.Text = "Estados del documento"
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.btCancel)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(620, 408)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(145, 40)
        Me.WinRoundPanel1.TabIndex = 14
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btCancel.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btCancel.Location = New System.Drawing.Point(20, 10)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.ResourceKeyForBgImage = Nothing
        Me.btCancel.ResourceKeyForTooltip = Nothing
        Me.btCancel.Size = New System.Drawing.Size(112, 21)
        Me.btCancel.TabIndex = 13
        Me.btCancel.Text = "Cancel"
        '
        'FormEstadosDocumento
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(764, 446)
        Me.Controls.Add(Me.Tipos_Estados_Documento)
        Me.Controls.Add(Me.WinLabelEstadosDocumento)
        Me.Controls.Add(Me.WinLabelTodosEstados)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.WinButtonBorrar)
        Me.Controls.Add(Me.WinButtonAdd)
        Me.Controls.Add(Me.Estados_Documento)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormEstadosDocumento"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FormEstadosDocumentos"
        Me.Controls.SetChildIndex(Me.Estados_Documento, 0)
        Me.Controls.SetChildIndex(Me.WinButtonAdd, 0)
        Me.Controls.SetChildIndex(Me.WinButtonBorrar, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.WinLabelTodosEstados, 0)
        Me.Controls.SetChildIndex(Me.WinLabelEstadosDocumento, 0)
        Me.Controls.SetChildIndex(Me.Tipos_Estados_Documento, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
