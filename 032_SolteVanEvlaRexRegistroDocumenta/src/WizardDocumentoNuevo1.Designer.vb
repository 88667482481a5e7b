<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizardDocumentoNuevo1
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
        Me.components = New System.ComponentModel.Container()
        Me.ToolTipPaso1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.labelObra = New Gui.Forms.WinLabel()
        Me.labelSituacion = New Gui.Forms.WinLabel()
        Me.labelObraValor = New Gui.Forms.WinLabel()
        Me.labelSituacionValor = New Gui.Forms.WinLabel()
        Me.chkGruposTematicos = New Gui.Forms.WinCheckGroup(Me.components)
        Me.labelEdificacion = New Gui.Forms.WinLabel()
        Me.picOtrosTramites = New Gui.Forms.WinPictureBox()
        Me.rbtOtrosTramites = New Gui.Forms.WinRadioButton()
        Me.labelOtrosTramites = New Gui.Forms.WinLabel()
        Me.picOtrosTrabajos = New Gui.Forms.WinPictureBox()
        Me.picUrbanismo = New Gui.Forms.WinPictureBox()
        Me.picLegalizacion = New Gui.Forms.WinPictureBox()
        Me.picDemolicion = New Gui.Forms.WinPictureBox()
        Me.picConstruccion = New Gui.Forms.WinPictureBox()
        Me.rbtProyectoConstruccion = New Gui.Forms.WinRadioButton()
        Me.rbtotrosTrabajos = New Gui.Forms.WinRadioButton()
        Me.labelOtrosTrabajos = New Gui.Forms.WinLabel()
        Me.rbtUrbanismo = New Gui.Forms.WinRadioButton()
        Me.labelUrbanismo = New Gui.Forms.WinLabel()
        Me.rbtLegalizacion = New Gui.Forms.WinRadioButton()
        Me.rbtDemolicion = New Gui.Forms.WinRadioButton()
        Me.chkGruposTematicos.SuspendLayout()
        CType(Me.picOtrosTramites, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picOtrosTrabajos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picUrbanismo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLegalizacion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picDemolicion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picConstruccion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolTipPaso1
        '
        Me.ToolTipPaso1.AutoPopDelay = 20000
        Me.ToolTipPaso1.InitialDelay = 500
        Me.ToolTipPaso1.ReshowDelay = 100
        '
        'labelObra
        '
        Me.labelObra.AllowChangeColor = False
        Me.labelObra.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelObra.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelObra.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.labelObra.Location = New System.Drawing.Point(5, 14)
        Me.labelObra.Multiline = True
        Me.labelObra.Name = "labelObra"
        Me.labelObra.ReadOnly = True
        Me.labelObra.ResourceKeyForTooltip = Nothing
        Me.labelObra.Size = New System.Drawing.Size(71, 20)
        Me.labelObra.TabIndex = 23
        Me.labelObra.TabStop = False
        Me.labelObra.Text = "Obra:"
        '
        'labelSituacion
        '
        Me.labelSituacion.AllowChangeColor = False
        Me.labelSituacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelSituacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelSituacion.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.labelSituacion.Location = New System.Drawing.Point(5, 40)
        Me.labelSituacion.Multiline = True
        Me.labelSituacion.Name = "labelSituacion"
        Me.labelSituacion.ReadOnly = True
        Me.labelSituacion.ResourceKeyForTooltip = Nothing
        Me.labelSituacion.Size = New System.Drawing.Size(71, 20)
        Me.labelSituacion.TabIndex = 24
        Me.labelSituacion.TabStop = False
        Me.labelSituacion.Text = "Situación:"
        '
        'labelObraValor
        '
        Me.labelObraValor.AllowChangeColor = False
        Me.labelObraValor.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelObraValor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelObraValor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelObraValor.Location = New System.Drawing.Point(72, 14)
        Me.labelObraValor.Multiline = True
        Me.labelObraValor.Name = "labelObraValor"
        Me.labelObraValor.ReadOnly = True
        Me.labelObraValor.ResourceKeyForTooltip = Nothing
        Me.labelObraValor.Size = New System.Drawing.Size(567, 20)
        Me.labelObraValor.TabIndex = 25
        Me.labelObraValor.TabStop = False
        Me.labelObraValor.Text = "titulo"
        '
        'labelSituacionValor
        '
        Me.labelSituacionValor.AllowChangeColor = False
        Me.labelSituacionValor.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelSituacionValor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelSituacionValor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelSituacionValor.Location = New System.Drawing.Point(72, 40)
        Me.labelSituacionValor.Multiline = True
        Me.labelSituacionValor.Name = "labelSituacionValor"
        Me.labelSituacionValor.ReadOnly = True
        Me.labelSituacionValor.ResourceKeyForTooltip = Nothing
        Me.labelSituacionValor.Size = New System.Drawing.Size(567, 37)
        Me.labelSituacionValor.TabIndex = 26
        Me.labelSituacionValor.TabStop = False
        Me.labelSituacionValor.Text = "Enderezo"
        '
        'chkGruposTematicos
        '
        Me.chkGruposTematicos.AllowChangeColor = False
        Me.chkGruposTematicos.Checked = False
        Me.chkGruposTematicos.CheckVisible = True
        Me.chkGruposTematicos.Controls.Add(Me.labelEdificacion)
        Me.chkGruposTematicos.Controls.Add(Me.rbtotrosTrabajos)
        Me.chkGruposTematicos.Controls.Add(Me.rbtDemolicion)
        Me.chkGruposTematicos.Controls.Add(Me.picOtrosTramites)
        Me.chkGruposTematicos.Controls.Add(Me.rbtOtrosTramites)
        Me.chkGruposTematicos.Controls.Add(Me.labelOtrosTramites)
        Me.chkGruposTematicos.Controls.Add(Me.rbtLegalizacion)
        Me.chkGruposTematicos.Controls.Add(Me.picOtrosTrabajos)
        Me.chkGruposTematicos.Controls.Add(Me.picUrbanismo)
        Me.chkGruposTematicos.Controls.Add(Me.picLegalizacion)
        Me.chkGruposTematicos.Controls.Add(Me.picDemolicion)
        Me.chkGruposTematicos.Controls.Add(Me.picConstruccion)
        Me.chkGruposTematicos.Controls.Add(Me.rbtProyectoConstruccion)
        Me.chkGruposTematicos.Controls.Add(Me.labelUrbanismo)
        Me.chkGruposTematicos.Controls.Add(Me.labelOtrosTrabajos)
        Me.chkGruposTematicos.Controls.Add(Me.rbtUrbanismo)
        Me.chkGruposTematicos.enabled = True
        Me.chkGruposTematicos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkGruposTematicos.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.chkGruposTematicos.Location = New System.Drawing.Point(5, 83)
        Me.chkGruposTematicos.Name = "chkGruposTematicos"
        Me.chkGruposTematicos.PictureLocation = New System.Drawing.Point(176, 0)
        Me.chkGruposTematicos.PictureTag = Nothing
        Me.chkGruposTematicos.PictureVisible = True
        Me.chkGruposTematicos.Size = New System.Drawing.Size(634, 288)
        Me.chkGruposTematicos.TabIndex = 27
        Me.chkGruposTematicos.TabStop = False
        Me.chkGruposTematicos.text = "Seleccione o tipo de traballo profesional a presentar"
        Me.chkGruposTematicos.text = "Seleccione o tipo de traballo profesional a presentar"
        Me.chkGruposTematicos.UseLabelTitle = True
        '
        'labelEdificacion
        '
        Me.labelEdificacion.AllowChangeColor = False
        Me.labelEdificacion.BackColor = System.Drawing.SystemColors.Control
        Me.labelEdificacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEdificacion.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.labelEdificacion.Location = New System.Drawing.Point(28, 28)
        Me.labelEdificacion.Multiline = True
        Me.labelEdificacion.Name = "labelEdificacion"
        Me.labelEdificacion.ReadOnly = True
        Me.labelEdificacion.ResourceKeyForTooltip = Nothing
        Me.labelEdificacion.Size = New System.Drawing.Size(100, 20)
        Me.labelEdificacion.TabIndex = 26
        Me.labelEdificacion.TabStop = False
        Me.labelEdificacion.Text = "Edificación"
        '
        'picOtrosTramites
        '
        Me.picOtrosTramites.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picOtrosTramites.Location = New System.Drawing.Point(392, 54)
        Me.picOtrosTramites.Name = "picOtrosTramites"
        Me.picOtrosTramites.ResourceKeyForTooltip = Nothing
        Me.picOtrosTramites.Size = New System.Drawing.Size(36, 24)
        Me.picOtrosTramites.TabIndex = 41
        Me.picOtrosTramites.TabStop = False
        '
        'rbtOtrosTramites
        '
        Me.rbtOtrosTramites.AutoSize = True
        Me.rbtOtrosTramites.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtOtrosTramites.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtOtrosTramites.Location = New System.Drawing.Point(431, 56)
        Me.rbtOtrosTramites.Name = "rbtOtrosTramites"
        Me.rbtOtrosTramites.ResourceKeyForTooltip = Nothing
        Me.rbtOtrosTramites.Size = New System.Drawing.Size(119, 22)
        Me.rbtOtrosTramites.TabIndex = 35
        Me.rbtOtrosTramites.TabStop = True
        Me.rbtOtrosTramites.Text = "Otros tramites"
        Me.rbtOtrosTramites.UseVisualStyleBackColor = True
        '
        'labelOtrosTramites
        '
        Me.labelOtrosTramites.AllowChangeColor = False
        Me.labelOtrosTramites.BackColor = System.Drawing.SystemColors.Control
        Me.labelOtrosTramites.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelOtrosTramites.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.labelOtrosTramites.Location = New System.Drawing.Point(392, 28)
        Me.labelOtrosTramites.Multiline = True
        Me.labelOtrosTramites.Name = "labelOtrosTramites"
        Me.labelOtrosTramites.ReadOnly = True
        Me.labelOtrosTramites.ResourceKeyForTooltip = Nothing
        Me.labelOtrosTramites.Size = New System.Drawing.Size(100, 20)
        Me.labelOtrosTramites.TabIndex = 34
        Me.labelOtrosTramites.TabStop = False
        Me.labelOtrosTramites.Text = "Otros tramites"
        '
        'picOtrosTrabajos
        '
        Me.picOtrosTrabajos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picOtrosTrabajos.Location = New System.Drawing.Point(28, 246)
        Me.picOtrosTrabajos.Name = "picOtrosTrabajos"
        Me.picOtrosTrabajos.ResourceKeyForTooltip = Nothing
        Me.picOtrosTrabajos.Size = New System.Drawing.Size(36, 24)
        Me.picOtrosTrabajos.TabIndex = 40
        Me.picOtrosTrabajos.TabStop = False
        '
        'picUrbanismo
        '
        Me.picUrbanismo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picUrbanismo.Location = New System.Drawing.Point(28, 180)
        Me.picUrbanismo.Name = "picUrbanismo"
        Me.picUrbanismo.ResourceKeyForTooltip = Nothing
        Me.picUrbanismo.Size = New System.Drawing.Size(36, 24)
        Me.picUrbanismo.TabIndex = 39
        Me.picUrbanismo.TabStop = False
        '
        'picLegalizacion
        '
        Me.picLegalizacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picLegalizacion.Location = New System.Drawing.Point(28, 114)
        Me.picLegalizacion.Name = "picLegalizacion"
        Me.picLegalizacion.ResourceKeyForTooltip = Nothing
        Me.picLegalizacion.Size = New System.Drawing.Size(36, 24)
        Me.picLegalizacion.TabIndex = 38
        Me.picLegalizacion.TabStop = False
        '
        'picDemolicion
        '
        Me.picDemolicion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picDemolicion.Location = New System.Drawing.Point(28, 84)
        Me.picDemolicion.Name = "picDemolicion"
        Me.picDemolicion.ResourceKeyForTooltip = Nothing
        Me.picDemolicion.Size = New System.Drawing.Size(36, 24)
        Me.picDemolicion.TabIndex = 37
        Me.picDemolicion.TabStop = False
        '
        'picConstruccion
        '
        Me.picConstruccion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picConstruccion.Location = New System.Drawing.Point(28, 54)
        Me.picConstruccion.Name = "picConstruccion"
        Me.picConstruccion.ResourceKeyForTooltip = Nothing
        Me.picConstruccion.Size = New System.Drawing.Size(36, 24)
        Me.picConstruccion.TabIndex = 36
        Me.picConstruccion.TabStop = False
        '
        'rbtProyectoConstruccion
        '
        Me.rbtProyectoConstruccion.AutoSize = True
        Me.rbtProyectoConstruccion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtProyectoConstruccion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtProyectoConstruccion.Location = New System.Drawing.Point(67, 56)
        Me.rbtProyectoConstruccion.Name = "rbtProyectoConstruccion"
        Me.rbtProyectoConstruccion.ResourceKeyForTooltip = Nothing
        Me.rbtProyectoConstruccion.Size = New System.Drawing.Size(196, 22)
        Me.rbtProyectoConstruccion.TabIndex = 27
        Me.rbtProyectoConstruccion.TabStop = True
        Me.rbtProyectoConstruccion.Text = "Proyectos de construcción"
        Me.rbtProyectoConstruccion.UseVisualStyleBackColor = True
        '
        'rbtotrosTrabajos
        '
        Me.rbtotrosTrabajos.AutoSize = True
        Me.rbtotrosTrabajos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtotrosTrabajos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtotrosTrabajos.Location = New System.Drawing.Point(67, 248)
        Me.rbtotrosTrabajos.Name = "rbtotrosTrabajos"
        Me.rbtotrosTrabajos.ResourceKeyForTooltip = Nothing
        Me.rbtotrosTrabajos.Size = New System.Drawing.Size(202, 22)
        Me.rbtotrosTrabajos.TabIndex = 33
        Me.rbtotrosTrabajos.TabStop = True
        Me.rbtotrosTrabajos.Text = "Otros trabajos profesionales"
        Me.rbtotrosTrabajos.UseVisualStyleBackColor = True
        '
        'labelOtrosTrabajos
        '
        Me.labelOtrosTrabajos.AllowChangeColor = False
        Me.labelOtrosTrabajos.BackColor = System.Drawing.SystemColors.Control
        Me.labelOtrosTrabajos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelOtrosTrabajos.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.labelOtrosTrabajos.Location = New System.Drawing.Point(28, 220)
        Me.labelOtrosTrabajos.Multiline = True
        Me.labelOtrosTrabajos.Name = "labelOtrosTrabajos"
        Me.labelOtrosTrabajos.ReadOnly = True
        Me.labelOtrosTrabajos.ResourceKeyForTooltip = Nothing
        Me.labelOtrosTrabajos.Size = New System.Drawing.Size(203, 20)
        Me.labelOtrosTrabajos.TabIndex = 32
        Me.labelOtrosTrabajos.TabStop = False
        Me.labelOtrosTrabajos.Text = "Otros trabajos profesionales"
        '
        'rbtUrbanismo
        '
        Me.rbtUrbanismo.AutoSize = True
        Me.rbtUrbanismo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtUrbanismo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtUrbanismo.Location = New System.Drawing.Point(67, 182)
        Me.rbtUrbanismo.Name = "rbtUrbanismo"
        Me.rbtUrbanismo.ResourceKeyForTooltip = Nothing
        Me.rbtUrbanismo.Size = New System.Drawing.Size(97, 22)
        Me.rbtUrbanismo.TabIndex = 31
        Me.rbtUrbanismo.TabStop = True
        Me.rbtUrbanismo.Text = "Urbanismo"
        Me.rbtUrbanismo.UseVisualStyleBackColor = True
        '
        'labelUrbanismo
        '
        Me.labelUrbanismo.AllowChangeColor = False
        Me.labelUrbanismo.BackColor = System.Drawing.SystemColors.Control
        Me.labelUrbanismo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelUrbanismo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.labelUrbanismo.Location = New System.Drawing.Point(28, 154)
        Me.labelUrbanismo.Multiline = True
        Me.labelUrbanismo.Name = "labelUrbanismo"
        Me.labelUrbanismo.ReadOnly = True
        Me.labelUrbanismo.ResourceKeyForTooltip = Nothing
        Me.labelUrbanismo.Size = New System.Drawing.Size(100, 20)
        Me.labelUrbanismo.TabIndex = 30
        Me.labelUrbanismo.TabStop = False
        Me.labelUrbanismo.Text = "Urbanismo"
        '
        'rbtLegalizacion
        '
        Me.rbtLegalizacion.AutoSize = True
        Me.rbtLegalizacion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtLegalizacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtLegalizacion.Location = New System.Drawing.Point(67, 116)
        Me.rbtLegalizacion.Name = "rbtLegalizacion"
        Me.rbtLegalizacion.ResourceKeyForTooltip = Nothing
        Me.rbtLegalizacion.Size = New System.Drawing.Size(195, 22)
        Me.rbtLegalizacion.TabIndex = 29
        Me.rbtLegalizacion.TabStop = True
        Me.rbtLegalizacion.Text = "Expedientes de legalización"
        Me.rbtLegalizacion.UseVisualStyleBackColor = True
        '
        'rbtDemolicion
        '
        Me.rbtDemolicion.AutoSize = True
        Me.rbtDemolicion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtDemolicion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.rbtDemolicion.Location = New System.Drawing.Point(67, 86)
        Me.rbtDemolicion.Name = "rbtDemolicion"
        Me.rbtDemolicion.ResourceKeyForTooltip = Nothing
        Me.rbtDemolicion.Size = New System.Drawing.Size(181, 22)
        Me.rbtDemolicion.TabIndex = 28
        Me.rbtDemolicion.TabStop = True
        Me.rbtDemolicion.Text = "Proyectos de demolición"
        Me.rbtDemolicion.UseVisualStyleBackColor = True
        '
        'WizardDocumentoNuevo1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chkGruposTematicos)
        Me.Controls.Add(Me.labelSituacionValor)
        Me.Controls.Add(Me.labelObraValor)
        Me.Controls.Add(Me.labelSituacion)
        Me.Controls.Add(Me.labelObra)
        Me.Name = "WizardDocumentoNuevo1"
        Me.Size = New System.Drawing.Size(650, 463)
        Me.chkGruposTematicos.ResumeLayout(False)
        Me.chkGruposTematicos.PerformLayout()
        CType(Me.picOtrosTramites, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picOtrosTrabajos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picUrbanismo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLegalizacion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picDemolicion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picConstruccion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents labelObra As Gui.Forms.WinLabel
    Friend WithEvents labelSituacion As Gui.Forms.WinLabel
    Friend WithEvents labelObraValor As Gui.Forms.WinLabel
    Friend WithEvents labelSituacionValor As Gui.Forms.WinLabel
    Friend WithEvents chkGruposTematicos As Gui.Forms.WinCheckGroup
    Friend WithEvents picOtrosTramites As Gui.Forms.WinPictureBox
    Friend WithEvents picOtrosTrabajos As Gui.Forms.WinPictureBox
    Friend WithEvents picUrbanismo As Gui.Forms.WinPictureBox
    Friend WithEvents picLegalizacion As Gui.Forms.WinPictureBox
    Friend WithEvents picDemolicion As Gui.Forms.WinPictureBox
    Friend WithEvents picConstruccion As Gui.Forms.WinPictureBox
    Friend WithEvents rbtOtrosTramites As Gui.Forms.WinRadioButton
    Friend WithEvents labelOtrosTramites As Gui.Forms.WinLabel
    Friend WithEvents rbtotrosTrabajos As Gui.Forms.WinRadioButton
    Friend WithEvents labelOtrosTrabajos As Gui.Forms.WinLabel
    Friend WithEvents rbtUrbanismo As Gui.Forms.WinRadioButton
    Friend WithEvents labelUrbanismo As Gui.Forms.WinLabel
    Friend WithEvents rbtLegalizacion As Gui.Forms.WinRadioButton
    Friend WithEvents rbtDemolicion As Gui.Forms.WinRadioButton
    Friend WithEvents rbtProyectoConstruccion As Gui.Forms.WinRadioButton
    Friend WithEvents labelEdificacion As Gui.Forms.WinLabel
    Friend WithEvents ToolTipPaso1 As System.Windows.Forms.ToolTip

End Class
