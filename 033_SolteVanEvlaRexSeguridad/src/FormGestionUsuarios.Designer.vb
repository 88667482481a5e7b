Partial Public Class FormGestionUsuarios
  Inherits Gui.Forms.WinForm

#Region " Código generado por el Diseñador de Windows Forms "

  'Form reemplaza a Dispose para limpiar la lista de componentes.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Requerido por el Diseñador de Windows Forms
  Private components As System.ComponentModel.IContainer

  Friend WithEvents WinLabelUsuarios As Gui.Forms.WinLabel
  Friend WithEvents ImageListUsuarios As System.Windows.Forms.ImageList
  Friend WithEvents WinListViewUsuarios As Gui.Forms.WinListView
  'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
  'Puede modificarse utilizando el Diseñador de Windows Forms. 
  'No lo modifique con el editor de código.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormGestionUsuarios))
    Me.WinLabelUsuarios = New Gui.Forms.WinLabel()
    Me.ImageListUsuarios = New System.Windows.Forms.ImageList(Me.components)
    Me.WinListViewUsuarios = New Gui.Forms.WinListView()
    Me.SuspendLayout()
    '
    'WinLabelUsuarios
    '
    Me.WinLabelUsuarios.BackColor = System.Drawing.Color.FromArgb(CType(227, Byte), CType(227, Byte), CType(227, Byte))
    Me.WinLabelUsuarios.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.WinLabelUsuarios.Font = New System.Drawing.Font("Tahoma", 10.0!)
    Me.WinLabelUsuarios.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
    Me.WinLabelUsuarios.Location = New System.Drawing.Point(14, 14)
    Me.WinLabelUsuarios.Multiline = True
    Me.WinLabelUsuarios.Name = "WinLabelUsuarios"
    Me.WinLabelUsuarios.ReadOnly = True
    Me.WinLabelUsuarios.ResourceKeyForTooltip = Nothing
    Me.WinLabelUsuarios.Size = New System.Drawing.Size(103, 17)
    Me.WinLabelUsuarios.TabIndex = 0
    Me.WinLabelUsuarios.TabStop = False
    Me.WinLabelUsuarios.Text = "Usuarios:"
    '
    'ImageListUsuarios
    '
    Me.ImageListUsuarios.ImageSize = New System.Drawing.Size(16, 16)
    ' The form's .resx is not among the sources: without it the list's images are not loaded.
    Try
      Me.ImageListUsuarios.ImageStream = CType(resources.GetObject("ImageListUsuarios.ImageStream"), System.Windows.Forms.ImageListStreamer)
    Catch ex As System.Resources.MissingManifestResourceException
    End Try
    Me.ImageListUsuarios.TransparentColor = System.Drawing.Color.Transparent
    '
    'WinListViewUsuarios
    '
    Me.WinListViewUsuarios.AllowColumnReorder = True
    Me.WinListViewUsuarios.FullRowSelect = True
    Me.WinListViewUsuarios.Location = New System.Drawing.Point(15, 40)
    Me.WinListViewUsuarios.Name = "WinListViewUsuarios"
    Me.WinListViewUsuarios.ResourceKeyForToolTip = Nothing
    Me.WinListViewUsuarios.ShowHandCursor = False
    Me.WinListViewUsuarios.Size = New System.Drawing.Size(620, 385)
    Me.WinListViewUsuarios.SmallImageList = Me.ImageListUsuarios
    Me.WinListViewUsuarios.Sorting = System.Windows.Forms.SortOrder.Ascending
    Me.WinListViewUsuarios.TabIndex = 0
    Me.WinListViewUsuarios.View = System.Windows.Forms.View.Details
    '
    'FormGestionUsuarios
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(839, 498)
    Me.Controls.Add(Me.WinListViewUsuarios)
    Me.Controls.Add(Me.WinLabelUsuarios)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.Name = "FormGestionUsuarios"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "FormGestionUsuarios"
    Me.Controls.SetChildIndex(Me.WinLabelUsuarios, 0)
    Me.Controls.SetChildIndex(Me.WinListViewUsuarios, 0)
    Me.ResumeLayout(False)

  End Sub

#End Region

End Class
