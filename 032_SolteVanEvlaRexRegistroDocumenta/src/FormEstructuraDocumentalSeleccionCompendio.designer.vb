Imports Gui
Imports Gui.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FormEstructuraDocumentalSeleccionCompendio
    Inherits Gui.Forms.WinForm

    'Descartar los recursos que se estén utilizando.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <Global.System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo()
        Me.WinButtonAceptar = New Gui.Forms.WinButton()
        Me.winButtonCancelar = New Gui.Forms.WinButton()
        Me.rbtFicheros = New Gui.Forms.WinRadioButton()
        Me.rbtCompendioDocumento = New Gui.Forms.WinRadioButton()
        Me.rbtCompendioCarpetas = New Gui.Forms.WinRadioButton()
        Me.ToolTiprbt = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBoxTipoEstructura = New Gui.Forms.WinGroupBox()
        Me.rbtNivel2 = New Gui.Forms.WinRadioButton()
        Me.rbtNivel1 = New Gui.Forms.WinRadioButton()
        Me.rbtNivel0 = New Gui.Forms.WinRadioButton()
        Me.WinRoundPanel1.SuspendLayout()
        Me.GroupBoxTipoEstructura.SuspendLayout()
        Me.SuspendLayout()
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonAceptar)
        Me.WinRoundPanel1.Controls.Add(Me.winButtonCancelar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(459, 162)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(155, 40)
        Me.WinRoundPanel1.TabIndex = 47
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(8, 8)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(66, 24)
        Me.WinButtonAceptar.TabIndex = 19
        Me.WinButtonAceptar.Text = "Aceptar"
        '
        'winButtonCancelar
        '
        Me.winButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.winButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.winButtonCancelar.Location = New System.Drawing.Point(81, 8)
        Me.winButtonCancelar.Name = "winButtonCancelar"
        Me.winButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.winButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.winButtonCancelar.Size = New System.Drawing.Size(66, 24)
        Me.winButtonCancelar.TabIndex = 20
        Me.winButtonCancelar.Text = "Cancelar"
        '
        'rbtFicheros
        '
        Me.rbtFicheros.Checked = True
        Me.rbtFicheros.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtFicheros.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtFicheros.Location = New System.Drawing.Point(12, 26)
        Me.rbtFicheros.Name = "rbtFicheros"
        Me.rbtFicheros.ResourceKeyForTooltip = Nothing
        Me.rbtFicheros.Size = New System.Drawing.Size(162, 16)
        Me.rbtFicheros.TabIndex = 48
        Me.rbtFicheros.TabStop = True
        Me.rbtFicheros.Text = "Archivos individuales"
        '
        'rbtCompendioDocumento
        '
        Me.rbtCompendioDocumento.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtCompendioDocumento.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtCompendioDocumento.Location = New System.Drawing.Point(12, 124)
        Me.rbtCompendioDocumento.Name = "rbtCompendioDocumento"
        Me.rbtCompendioDocumento.ResourceKeyForTooltip = Nothing
        Me.rbtCompendioDocumento.Size = New System.Drawing.Size(617, 16)
        Me.rbtCompendioDocumento.TabIndex = 49
        Me.rbtCompendioDocumento.Text = "Xerar un único ficheiro .pdf incluíndo todos os arquivos do Traballo (só válido a " &
    "efectos de impresión)"
        '
        'rbtCompendioCarpetas
        '
        Me.rbtCompendioCarpetas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtCompendioCarpetas.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtCompendioCarpetas.Location = New System.Drawing.Point(12, 80)
        Me.rbtCompendioCarpetas.Name = "rbtCompendioCarpetas"
        Me.rbtCompendioCarpetas.ResourceKeyForTooltip = Nothing
        Me.rbtCompendioCarpetas.Size = New System.Drawing.Size(685, 16)
        Me.rbtCompendioCarpetas.TabIndex = 50
        Me.rbtCompendioCarpetas.Text = "Xerar un ficheiro .pdf por cada carpeta de primeiro nivel do Documento (só válido " &
    "a efectos de impresión)"
        '
        'ToolTiprbt
        '
        Me.ToolTiprbt.Active = False
        Me.ToolTiprbt.AutoPopDelay = 30000
        Me.ToolTiprbt.InitialDelay = 500
        Me.ToolTiprbt.ReshowDelay = 100
        '
        'GroupBoxTipoEstructura
        '
        Me.GroupBoxTipoEstructura.AllowChangeColor = True
        Me.GroupBoxTipoEstructura.Controls.Add(Me.rbtNivel2)
        Me.GroupBoxTipoEstructura.Controls.Add(Me.rbtNivel1)
        Me.GroupBoxTipoEstructura.Controls.Add(Me.rbtNivel0)
        Me.GroupBoxTipoEstructura.enabled = True
        Me.GroupBoxTipoEstructura.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxTipoEstructura.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxTipoEstructura.Location = New System.Drawing.Point(159, 19)
        Me.GroupBoxTipoEstructura.Name = "GroupBoxTipoEstructura"
        Me.GroupBoxTipoEstructura.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBoxTipoEstructura.Size = New System.Drawing.Size(455, 46)
        Me.GroupBoxTipoEstructura.TabIndex = 275
        Me.GroupBoxTipoEstructura.TabStop = False
        Me.GroupBoxTipoEstructura.text = "Agrupación de archivos"
        Me.GroupBoxTipoEstructura.text = "Agrupación de archivos"
        Me.GroupBoxTipoEstructura.UseLabelTitle = True
        '
        'rbtNivel2
        '
        Me.rbtNivel2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtNivel2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtNivel2.Location = New System.Drawing.Point(296, 18)
        Me.rbtNivel2.Name = "rbtNivel2"
        Me.rbtNivel2.ResourceKeyForTooltip = Nothing
        Me.rbtNivel2.Size = New System.Drawing.Size(151, 16)
        Me.rbtNivel2.TabIndex = 243
        Me.rbtNivel2.Text = "Carpetas y subcarpetas"
        '
        'rbtNivel1
        '
        Me.rbtNivel1.Checked = True
        Me.rbtNivel1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtNivel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtNivel1.Location = New System.Drawing.Point(110, 18)
        Me.rbtNivel1.Name = "rbtNivel1"
        Me.rbtNivel1.ResourceKeyForTooltip = Nothing
        Me.rbtNivel1.Size = New System.Drawing.Size(170, 16)
        Me.rbtNivel1.TabIndex = 242
        Me.rbtNivel1.TabStop = True
        Me.rbtNivel1.Text = "Solo carpetas primer nivel"
        '
        'rbtNivel0
        '
        Me.rbtNivel0.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtNivel0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtNivel0.Location = New System.Drawing.Point(21, 18)
        Me.rbtNivel0.Name = "rbtNivel0"
        Me.rbtNivel0.ResourceKeyForTooltip = Nothing
        Me.rbtNivel0.Size = New System.Drawing.Size(73, 16)
        Me.rbtNivel0.TabIndex = 241
        Me.rbtNivel0.Text = "Traballo"
        '
        'FormEstructuraDocumentalSeleccionCompendio
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(644, 213)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBoxTipoEstructura)
        Me.Controls.Add(Me.rbtCompendioCarpetas)
        Me.Controls.Add(Me.rbtFicheros)
        Me.Controls.Add(Me.rbtCompendioDocumento)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MinimizeBox = False
        Me.Name = "FormEstructuraDocumentalSeleccionCompendio"
        Me.Text = "Exportar a disco"
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.rbtCompendioDocumento, 0)
        Me.Controls.SetChildIndex(Me.rbtFicheros, 0)
        Me.Controls.SetChildIndex(Me.rbtCompendioCarpetas, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxTipoEstructura, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.GroupBoxTipoEstructura.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBoxTipoEstructura As WinGroupBox
    Friend WithEvents rbtNivel2 As WinRadioButton
    Friend WithEvents rbtNivel1 As WinRadioButton
    Friend WithEvents rbtNivel0 As WinRadioButton
    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Friend WithEvents winButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents rbtFicheros As Gui.Forms.WinRadioButton
    Friend WithEvents rbtCompendioDocumento As Gui.Forms.WinRadioButton
    Friend WithEvents rbtCompendioCarpetas As Gui.Forms.WinRadioButton
    Friend WithEvents ToolTiprbt As System.Windows.Forms.ToolTip
End Class
