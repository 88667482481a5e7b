<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class WizardDocumentoNuevoPaso3
    Inherits Gui.Forms.WinUserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizardDocumentoNuevoPaso3))
        Me.WinLabelFunciones = New Gui.Forms.WinLabel
        Me.WinLabelTramite = New Gui.Forms.WinLabel
        Me.UcColegiadosDocumentoAsistente = New SolteVan.EvlaRex.RegistroDocumental.UcColegiadosDocumento
        Me.SuspendLayout()
        '
        'WinLabelFunciones
        '
        Me.WinLabelFunciones.AllowChangeColor = False
        Me.WinLabelFunciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.WinLabelFunciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelFunciones.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelFunciones.Location = New System.Drawing.Point(30, 33)
        Me.WinLabelFunciones.Multiline = True
        Me.WinLabelFunciones.Name = "WinLabelFunciones"
        Me.WinLabelFunciones.ReadOnly = True
        Me.WinLabelFunciones.ResourceKeyForTooltip = Nothing
        Me.WinLabelFunciones.Size = New System.Drawing.Size(576, 78)
        Me.WinLabelFunciones.TabIndex = 274
        Me.WinLabelFunciones.TabStop = False
        Me.WinLabelFunciones.Text = resources.GetString("WinLabelFunciones.Text")
        '
        'WinLabelTramite
        '
        Me.WinLabelTramite.AllowChangeColor = False
        Me.WinLabelTramite.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.WinLabelTramite.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTramite.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelTramite.Location = New System.Drawing.Point(48, 3)
        Me.WinLabelTramite.Multiline = True
        Me.WinLabelTramite.Name = "WinLabelTramite"
        Me.WinLabelTramite.ReadOnly = True
        Me.WinLabelTramite.ResourceKeyForTooltip = Nothing
        Me.WinLabelTramite.Size = New System.Drawing.Size(560, 12)
        Me.WinLabelTramite.TabIndex = 275
        Me.WinLabelTramite.TabStop = False
        Me.WinLabelTramite.Text = "Tramite"
        Me.WinLabelTramite.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'UcColegiadosDocumentoAsistente
        '
        Me.UcColegiadosDocumentoAsistente.DisplayMode = Gui.DisplayModes.View
        Me.UcColegiadosDocumentoAsistente.dTableColegiados = Nothing
        Me.UcColegiadosDocumentoAsistente.IdDocumento = 0
        Me.UcColegiadosDocumentoAsistente.IdExpediente = 0
        Me.UcColegiadosDocumentoAsistente.IdTipoAutorizacionMunicipal = 0
        Me.UcColegiadosDocumentoAsistente.IdTipoFase = 0
        Me.UcColegiadosDocumentoAsistente.IdTipoGrupoTematico = 0
        Me.UcColegiadosDocumentoAsistente.Location = New System.Drawing.Point(30, 112)
        Me.UcColegiadosDocumentoAsistente.Name = "UcColegiadosDocumentoAsistente"
        Me.UcColegiadosDocumentoAsistente.Size = New System.Drawing.Size(600, 183)
        Me.UcColegiadosDocumentoAsistente.TabIndex = 0
        '
        'WizardDocumentoNuevoPaso3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.UcColegiadosDocumentoAsistente)
        Me.Controls.Add(Me.WinLabelTramite)
        Me.Controls.Add(Me.WinLabelFunciones)
        Me.Name = "WizardDocumentoNuevoPaso3"
        Me.Size = New System.Drawing.Size(626, 416)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents UcColegiadosDocumentoAsistente As UcColegiadosDocumento
    Friend WithEvents WinLabelFunciones As Gui.Forms.WinLabel
    Friend WithEvents WinLabelTramite As Gui.Forms.WinLabel

End Class
