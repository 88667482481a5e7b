Imports Gui.Forms

Partial Class FormDocumentacion

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub


    Public WithEvents WinListViewDocumentos As Gui.Forms.WinListView
    Friend WithEvents lblDocumentacion As WinLabel
    Friend WithEvents ImageListIconos As System.Windows.Forms.ImageList
    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.WinListViewDocumentos = New Gui.Forms.WinListView()
        Me.lblDocumentacion = New Gui.Forms.WinLabel()
        Me.ImageListIconos = New System.Windows.Forms.ImageList(Me.components)
        Me.WinRoundPanel1 = New PanelRedondo()
        Me.WinButtonCancelar = New Gui.Forms.WinButton()
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'WinListViewDocumentos
        '
        Me.WinListViewDocumentos.AllowColumnReorder = True
        Me.WinListViewDocumentos.AutoArrange = False
        Me.WinListViewDocumentos.BackColor = System.Drawing.Color.White
        Me.WinListViewDocumentos.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinListViewDocumentos.FullRowSelect = True
        Me.WinListViewDocumentos.Location = New System.Drawing.Point(24, 40)
        Me.WinListViewDocumentos.Name = "WinListViewDocumentos"
        Me.WinListViewDocumentos.ResourceKeyForToolTip = Nothing
        Me.WinListViewDocumentos.ShowHandCursor = False
        Me.WinListViewDocumentos.Size = New System.Drawing.Size(688, 432)
        Me.WinListViewDocumentos.TabIndex = 27
        Me.WinListViewDocumentos.View = System.Windows.Forms.View.Details
        '
        'lblDocumentacion
        '
        Me.lblDocumentacion.AllowChangeColor = False
        Me.lblDocumentacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblDocumentacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblDocumentacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblDocumentacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblDocumentacion.Location = New System.Drawing.Point(24, 16)
        Me.lblDocumentacion.Multiline = True
        Me.lblDocumentacion.Name = "lblDocumentacion"
        Me.lblDocumentacion.ReadOnly = True
        Me.lblDocumentacion.ResourceKeyForTooltip = Nothing
        Me.lblDocumentacion.Size = New System.Drawing.Size(688, 16)
        Me.lblDocumentacion.TabIndex = 32
        Me.lblDocumentacion.TabStop = False
        Me.lblDocumentacion.Text = "Documentación"
        '
        'ImageListIconos
        '
        Me.ImageListIconos.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListIconos.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListIconos.TransparentColor = System.Drawing.Color.Transparent
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonCancelar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(608, 480)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(90, 40)
        Me.WinRoundPanel1.TabIndex = 33
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(8, 8)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(75, 24)
        Me.WinButtonCancelar.TabIndex = 28
        Me.WinButtonCancelar.Text = "CANCELAR"
        '
        'FormDocumentacion
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(744, 526)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.lblDocumentacion)
        Me.Controls.Add(Me.WinListViewDocumentos)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Name = "FormDocumentacion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.SetChildIndex(Me.WinListViewDocumentos, 0)
        Me.Controls.SetChildIndex(Me.lblDocumentacion, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
