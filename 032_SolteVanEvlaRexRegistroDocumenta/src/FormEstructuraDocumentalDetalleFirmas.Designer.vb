<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormEstructuraDocumentalDetalleFirmas
    Inherits Gui.Forms.WinForm

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.textboxNumeroSerie = New Gui.Forms.WinTextBox()
        Me.labelnumeroserie = New Gui.Forms.WinLabel()
        Me.buttonExcluir = New Gui.Forms.WinButton()
        Me.chekboxTodos = New Gui.Forms.WinCheckBox()
        Me.textboxValidoDesde = New Gui.Forms.WinTextBox()
        Me.labelValidodesde = New Gui.Forms.WinLabel()
        Me.textboxValidoHasta = New Gui.Forms.WinTextBox()
        Me.labelValidoHasta = New Gui.Forms.WinLabel()
        Me.textboxEntidadCa = New Gui.Forms.WinTextBox()
        Me.labelEntidadCa = New Gui.Forms.WinLabel()
        Me.textboxNif = New Gui.Forms.WinTextBox()
        Me.labelnif = New Gui.Forms.WinLabel()
        Me.labelArchivo = New Gui.Forms.WinLabel()
        Me.textboxNombreEnArchivo = New Gui.Forms.WinTextBox()
        Me.labelNombreEnArchivo = New Gui.Forms.WinLabel()
        Me.checkboxExcluir = New Gui.Forms.WinCheckBox()
        Me.buttonOscp = New Gui.Forms.WinButton()
        Me.textboxFechaExclusionControl = New Gui.Forms.WinTextBox()
        Me.labelFechaExclusionControl = New Gui.Forms.WinLabel()
        Me.textboxUsuario = New Gui.Forms.WinTextBox()
        Me.SuspendLayout()
        '
        'textboxNumeroSerie
        '
        Me.textboxNumeroSerie.AllowChangeColor = False
        Me.textboxNumeroSerie.CurrentEditionMode = Nothing
        Me.textboxNumeroSerie.DecimalNumber = 0R
        Me.textboxNumeroSerie.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNumeroSerie.Location = New System.Drawing.Point(224, 111)
        Me.textboxNumeroSerie.MaxLength = 50
        Me.textboxNumeroSerie.Name = "textboxNumeroSerie"
        Me.textboxNumeroSerie.NumberOfDecimalDigits = 2
        Me.textboxNumeroSerie.ResourceKeyForTooltip = Nothing
        Me.textboxNumeroSerie.Size = New System.Drawing.Size(270, 24)
        Me.textboxNumeroSerie.StoreDecimalNumber = False
        Me.textboxNumeroSerie.TabIndex = 57
        '
        'labelnumeroserie
        '
        Me.labelnumeroserie.AllowChangeColor = False
        Me.labelnumeroserie.BackColor = System.Drawing.SystemColors.Window
        Me.labelnumeroserie.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelnumeroserie.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelnumeroserie.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelnumeroserie.Location = New System.Drawing.Point(37, 111)
        Me.labelnumeroserie.Multiline = True
        Me.labelnumeroserie.Name = "labelnumeroserie"
        Me.labelnumeroserie.ReadOnly = True
        Me.labelnumeroserie.ResourceKeyForTooltip = Nothing
        Me.labelnumeroserie.Size = New System.Drawing.Size(143, 24)
        Me.labelnumeroserie.TabIndex = 58
        Me.labelnumeroserie.TabStop = False
        Me.labelnumeroserie.Text = "Numero de serie:"
        '
        'buttonExcluir
        '
        Me.buttonExcluir.Enabled = False
        Me.buttonExcluir.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonExcluir.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonExcluir.Location = New System.Drawing.Point(37, 321)
        Me.buttonExcluir.Name = "buttonExcluir"
        Me.buttonExcluir.ResourceKeyForBgImage = Nothing
        Me.buttonExcluir.ResourceKeyForTooltip = Nothing
        Me.buttonExcluir.Size = New System.Drawing.Size(121, 24)
        Me.buttonExcluir.TabIndex = 56
        Me.buttonExcluir.Text = "Excluir de control"
        '
        'chekboxTodos
        '
        Me.chekboxTodos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chekboxTodos.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chekboxTodos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.chekboxTodos.Location = New System.Drawing.Point(37, 351)
        Me.chekboxTodos.Name = "chekboxTodos"
        Me.chekboxTodos.ResourceKeyForTooltip = Nothing
        Me.chekboxTodos.Size = New System.Drawing.Size(579, 40)
        Me.chekboxTodos.TabIndex = 59
        Me.chekboxTodos.Text = "Revisados todos .pdf que presentan este certificado, aplicar para todo .pdf"
        '
        'textboxValidoDesde
        '
        Me.textboxValidoDesde.AllowChangeColor = False
        Me.textboxValidoDesde.CurrentEditionMode = Nothing
        Me.textboxValidoDesde.DecimalNumber = 0R
        Me.textboxValidoDesde.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxValidoDesde.Location = New System.Drawing.Point(224, 171)
        Me.textboxValidoDesde.MaxLength = 50
        Me.textboxValidoDesde.Name = "textboxValidoDesde"
        Me.textboxValidoDesde.NumberOfDecimalDigits = 2
        Me.textboxValidoDesde.ReadOnly = True
        Me.textboxValidoDesde.ResourceKeyForTooltip = Nothing
        Me.textboxValidoDesde.Size = New System.Drawing.Size(270, 24)
        Me.textboxValidoDesde.StoreDecimalNumber = False
        Me.textboxValidoDesde.TabIndex = 60
        '
        'labelValidodesde
        '
        Me.labelValidodesde.AllowChangeColor = False
        Me.labelValidodesde.BackColor = System.Drawing.SystemColors.Window
        Me.labelValidodesde.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelValidodesde.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelValidodesde.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelValidodesde.Location = New System.Drawing.Point(37, 171)
        Me.labelValidodesde.Multiline = True
        Me.labelValidodesde.Name = "labelValidodesde"
        Me.labelValidodesde.ReadOnly = True
        Me.labelValidodesde.ResourceKeyForTooltip = Nothing
        Me.labelValidodesde.Size = New System.Drawing.Size(143, 24)
        Me.labelValidodesde.TabIndex = 61
        Me.labelValidodesde.TabStop = False
        Me.labelValidodesde.Text = "Válido desde:"
        '
        'textboxValidoHasta
        '
        Me.textboxValidoHasta.AllowChangeColor = False
        Me.textboxValidoHasta.CurrentEditionMode = Nothing
        Me.textboxValidoHasta.DecimalNumber = 0R
        Me.textboxValidoHasta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxValidoHasta.Location = New System.Drawing.Point(224, 201)
        Me.textboxValidoHasta.MaxLength = 50
        Me.textboxValidoHasta.Name = "textboxValidoHasta"
        Me.textboxValidoHasta.NumberOfDecimalDigits = 2
        Me.textboxValidoHasta.ReadOnly = True
        Me.textboxValidoHasta.ResourceKeyForTooltip = Nothing
        Me.textboxValidoHasta.Size = New System.Drawing.Size(270, 24)
        Me.textboxValidoHasta.StoreDecimalNumber = False
        Me.textboxValidoHasta.TabIndex = 62
        '
        'labelValidoHasta
        '
        Me.labelValidoHasta.AllowChangeColor = False
        Me.labelValidoHasta.BackColor = System.Drawing.SystemColors.Window
        Me.labelValidoHasta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelValidoHasta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelValidoHasta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelValidoHasta.Location = New System.Drawing.Point(37, 201)
        Me.labelValidoHasta.Multiline = True
        Me.labelValidoHasta.Name = "labelValidoHasta"
        Me.labelValidoHasta.ReadOnly = True
        Me.labelValidoHasta.ResourceKeyForTooltip = Nothing
        Me.labelValidoHasta.Size = New System.Drawing.Size(143, 24)
        Me.labelValidoHasta.TabIndex = 63
        Me.labelValidoHasta.TabStop = False
        Me.labelValidoHasta.Text = "Valido hasta:"
        '
        'textboxEntidadCa
        '
        Me.textboxEntidadCa.AllowChangeColor = False
        Me.textboxEntidadCa.CurrentEditionMode = Nothing
        Me.textboxEntidadCa.DecimalNumber = 0R
        Me.textboxEntidadCa.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxEntidadCa.Location = New System.Drawing.Point(224, 141)
        Me.textboxEntidadCa.MaxLength = 50
        Me.textboxEntidadCa.Name = "textboxEntidadCa"
        Me.textboxEntidadCa.NumberOfDecimalDigits = 2
        Me.textboxEntidadCa.ResourceKeyForTooltip = Nothing
        Me.textboxEntidadCa.Size = New System.Drawing.Size(270, 24)
        Me.textboxEntidadCa.StoreDecimalNumber = False
        Me.textboxEntidadCa.TabIndex = 64
        '
        'labelEntidadCa
        '
        Me.labelEntidadCa.AllowChangeColor = False
        Me.labelEntidadCa.BackColor = System.Drawing.SystemColors.Window
        Me.labelEntidadCa.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEntidadCa.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEntidadCa.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEntidadCa.Location = New System.Drawing.Point(37, 141)
        Me.labelEntidadCa.Multiline = True
        Me.labelEntidadCa.Name = "labelEntidadCa"
        Me.labelEntidadCa.ReadOnly = True
        Me.labelEntidadCa.ResourceKeyForTooltip = Nothing
        Me.labelEntidadCa.Size = New System.Drawing.Size(143, 24)
        Me.labelEntidadCa.TabIndex = 65
        Me.labelEntidadCa.TabStop = False
        Me.labelEntidadCa.Text = "Entidad CA:"
        '
        'textboxNif
        '
        Me.textboxNif.AllowChangeColor = False
        Me.textboxNif.CurrentEditionMode = Nothing
        Me.textboxNif.DecimalNumber = 0R
        Me.textboxNif.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNif.Location = New System.Drawing.Point(224, 52)
        Me.textboxNif.MaxLength = 50
        Me.textboxNif.Name = "textboxNif"
        Me.textboxNif.NumberOfDecimalDigits = 2
        Me.textboxNif.ReadOnly = True
        Me.textboxNif.ResourceKeyForTooltip = Nothing
        Me.textboxNif.Size = New System.Drawing.Size(270, 24)
        Me.textboxNif.StoreDecimalNumber = False
        Me.textboxNif.TabIndex = 66
        '
        'labelnif
        '
        Me.labelnif.AllowChangeColor = False
        Me.labelnif.BackColor = System.Drawing.SystemColors.Window
        Me.labelnif.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelnif.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelnif.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelnif.Location = New System.Drawing.Point(37, 52)
        Me.labelnif.Multiline = True
        Me.labelnif.Name = "labelnif"
        Me.labelnif.ReadOnly = True
        Me.labelnif.ResourceKeyForTooltip = Nothing
        Me.labelnif.Size = New System.Drawing.Size(143, 24)
        Me.labelnif.TabIndex = 67
        Me.labelnif.TabStop = False
        Me.labelnif.Text = "Nif:"
        '
        'labelArchivo
        '
        Me.labelArchivo.AllowChangeColor = False
        Me.labelArchivo.BackColor = System.Drawing.SystemColors.Window
        Me.labelArchivo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelArchivo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelArchivo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelArchivo.Location = New System.Drawing.Point(37, 12)
        Me.labelArchivo.Multiline = True
        Me.labelArchivo.Name = "labelArchivo"
        Me.labelArchivo.ReadOnly = True
        Me.labelArchivo.ResourceKeyForTooltip = Nothing
        Me.labelArchivo.Size = New System.Drawing.Size(514, 24)
        Me.labelArchivo.TabIndex = 70
        Me.labelArchivo.TabStop = False
        Me.labelArchivo.Text = "Archivo blabla.pdf"
        '
        'textboxNombreEnArchivo
        '
        Me.textboxNombreEnArchivo.AllowChangeColor = False
        Me.textboxNombreEnArchivo.CurrentEditionMode = Nothing
        Me.textboxNombreEnArchivo.DecimalNumber = 0R
        Me.textboxNombreEnArchivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNombreEnArchivo.Location = New System.Drawing.Point(224, 82)
        Me.textboxNombreEnArchivo.MaxLength = 9
        Me.textboxNombreEnArchivo.Name = "textboxNombreEnArchivo"
        Me.textboxNombreEnArchivo.NumberOfDecimalDigits = 2
        Me.textboxNombreEnArchivo.ReadOnly = True
        Me.textboxNombreEnArchivo.ResourceKeyForTooltip = Nothing
        Me.textboxNombreEnArchivo.Size = New System.Drawing.Size(270, 24)
        Me.textboxNombreEnArchivo.StoreDecimalNumber = False
        Me.textboxNombreEnArchivo.TabIndex = 71
        '
        'labelNombreEnArchivo
        '
        Me.labelNombreEnArchivo.AllowChangeColor = False
        Me.labelNombreEnArchivo.BackColor = System.Drawing.SystemColors.Window
        Me.labelNombreEnArchivo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNombreEnArchivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelNombreEnArchivo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelNombreEnArchivo.Location = New System.Drawing.Point(37, 82)
        Me.labelNombreEnArchivo.Multiline = True
        Me.labelNombreEnArchivo.Name = "labelNombreEnArchivo"
        Me.labelNombreEnArchivo.ReadOnly = True
        Me.labelNombreEnArchivo.ResourceKeyForTooltip = Nothing
        Me.labelNombreEnArchivo.Size = New System.Drawing.Size(143, 24)
        Me.labelNombreEnArchivo.TabIndex = 72
        Me.labelNombreEnArchivo.TabStop = False
        Me.labelNombreEnArchivo.Text = "Nombre en archivo:"
        '
        'checkboxExcluir
        '
        Me.checkboxExcluir.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkboxExcluir.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.checkboxExcluir.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.checkboxExcluir.Location = New System.Drawing.Point(37, 275)
        Me.checkboxExcluir.Name = "checkboxExcluir"
        Me.checkboxExcluir.ResourceKeyForTooltip = Nothing
        Me.checkboxExcluir.Size = New System.Drawing.Size(505, 40)
        Me.checkboxExcluir.TabIndex = 73
        Me.checkboxExcluir.Text = "Realizadas verificacións oportunas que permiten excluir certificado de control en " & _
    "este .pdf"
        '
        'buttonOscp
        '
        Me.buttonOscp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonOscp.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonOscp.Location = New System.Drawing.Point(500, 111)
        Me.buttonOscp.Name = "buttonOscp"
        Me.buttonOscp.ResourceKeyForBgImage = Nothing
        Me.buttonOscp.ResourceKeyForTooltip = Nothing
        Me.buttonOscp.Size = New System.Drawing.Size(63, 24)
        Me.buttonOscp.TabIndex = 74
        Me.buttonOscp.Text = "OCSP"
        '
        'textboxFechaExclusionControl
        '
        Me.textboxFechaExclusionControl.AllowChangeColor = False
        Me.textboxFechaExclusionControl.CurrentEditionMode = Nothing
        Me.textboxFechaExclusionControl.DecimalNumber = 0R
        Me.textboxFechaExclusionControl.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxFechaExclusionControl.Location = New System.Drawing.Point(224, 397)
        Me.textboxFechaExclusionControl.MaxLength = 50
        Me.textboxFechaExclusionControl.Name = "textboxFechaExclusionControl"
        Me.textboxFechaExclusionControl.NumberOfDecimalDigits = 2
        Me.textboxFechaExclusionControl.ReadOnly = True
        Me.textboxFechaExclusionControl.ResourceKeyForTooltip = Nothing
        Me.textboxFechaExclusionControl.Size = New System.Drawing.Size(138, 24)
        Me.textboxFechaExclusionControl.StoreDecimalNumber = False
        Me.textboxFechaExclusionControl.TabIndex = 75
        '
        'labelFechaExclusionControl
        '
        Me.labelFechaExclusionControl.AllowChangeColor = False
        Me.labelFechaExclusionControl.BackColor = System.Drawing.SystemColors.Window
        Me.labelFechaExclusionControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaExclusionControl.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaExclusionControl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaExclusionControl.Location = New System.Drawing.Point(37, 397)
        Me.labelFechaExclusionControl.Multiline = True
        Me.labelFechaExclusionControl.Name = "labelFechaExclusionControl"
        Me.labelFechaExclusionControl.ReadOnly = True
        Me.labelFechaExclusionControl.ResourceKeyForTooltip = Nothing
        Me.labelFechaExclusionControl.Size = New System.Drawing.Size(143, 24)
        Me.labelFechaExclusionControl.TabIndex = 76
        Me.labelFechaExclusionControl.TabStop = False
        Me.labelFechaExclusionControl.Text = "Excluído de control:"
        '
        'textboxUsuario
        '
        Me.textboxUsuario.AllowChangeColor = False
        Me.textboxUsuario.CurrentEditionMode = Nothing
        Me.textboxUsuario.DecimalNumber = 0R
        Me.textboxUsuario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxUsuario.Location = New System.Drawing.Point(368, 397)
        Me.textboxUsuario.MaxLength = 50
        Me.textboxUsuario.Name = "textboxUsuario"
        Me.textboxUsuario.NumberOfDecimalDigits = 2
        Me.textboxUsuario.ReadOnly = True
        Me.textboxUsuario.ResourceKeyForTooltip = Nothing
        Me.textboxUsuario.Size = New System.Drawing.Size(126, 24)
        Me.textboxUsuario.StoreDecimalNumber = False
        Me.textboxUsuario.TabIndex = 77
        '
        'FormEstructuraDocumentalDetalleFirmas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(593, 474)
        Me.Controls.Add(Me.textboxUsuario)
        Me.Controls.Add(Me.textboxFechaExclusionControl)
        Me.Controls.Add(Me.labelFechaExclusionControl)
        Me.Controls.Add(Me.buttonOscp)
        Me.Controls.Add(Me.checkboxExcluir)
        Me.Controls.Add(Me.textboxNombreEnArchivo)
        Me.Controls.Add(Me.labelNombreEnArchivo)
        Me.Controls.Add(Me.labelArchivo)
        Me.Controls.Add(Me.textboxNif)
        Me.Controls.Add(Me.labelnif)
        Me.Controls.Add(Me.textboxEntidadCa)
        Me.Controls.Add(Me.labelEntidadCa)
        Me.Controls.Add(Me.textboxValidoHasta)
        Me.Controls.Add(Me.labelValidoHasta)
        Me.Controls.Add(Me.textboxValidoDesde)
        Me.Controls.Add(Me.labelValidodesde)
        Me.Controls.Add(Me.chekboxTodos)
        Me.Controls.Add(Me.textboxNumeroSerie)
        Me.Controls.Add(Me.labelnumeroserie)
        Me.Controls.Add(Me.buttonExcluir)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormEstructuraDocumentalDetalleFirmas"
        Me.Text = "Detalle Certificado:"
        Me.Controls.SetChildIndex(Me.buttonExcluir, 0)
        Me.Controls.SetChildIndex(Me.labelnumeroserie, 0)
        Me.Controls.SetChildIndex(Me.textboxNumeroSerie, 0)
        Me.Controls.SetChildIndex(Me.chekboxTodos, 0)
        Me.Controls.SetChildIndex(Me.labelValidodesde, 0)
        Me.Controls.SetChildIndex(Me.textboxValidoDesde, 0)
        Me.Controls.SetChildIndex(Me.labelValidoHasta, 0)
        Me.Controls.SetChildIndex(Me.textboxValidoHasta, 0)
        Me.Controls.SetChildIndex(Me.labelEntidadCa, 0)
        Me.Controls.SetChildIndex(Me.textboxEntidadCa, 0)
        Me.Controls.SetChildIndex(Me.labelnif, 0)
        Me.Controls.SetChildIndex(Me.textboxNif, 0)
        Me.Controls.SetChildIndex(Me.labelArchivo, 0)
        Me.Controls.SetChildIndex(Me.labelNombreEnArchivo, 0)
        Me.Controls.SetChildIndex(Me.textboxNombreEnArchivo, 0)
        Me.Controls.SetChildIndex(Me.checkboxExcluir, 0)
        Me.Controls.SetChildIndex(Me.buttonOscp, 0)
        Me.Controls.SetChildIndex(Me.labelFechaExclusionControl, 0)
        Me.Controls.SetChildIndex(Me.textboxFechaExclusionControl, 0)
        Me.Controls.SetChildIndex(Me.textboxUsuario, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents textboxNumeroSerie As Gui.Forms.WinTextBox
    Friend WithEvents labelnumeroserie As Gui.Forms.WinLabel
    Friend WithEvents buttonExcluir As Gui.Forms.WinButton
    Friend WithEvents chekboxTodos As Gui.Forms.WinCheckBox
    Protected Friend WithEvents textboxValidoDesde As Gui.Forms.WinTextBox
    Friend WithEvents labelValidodesde As Gui.Forms.WinLabel
    Protected Friend WithEvents textboxValidoHasta As Gui.Forms.WinTextBox
    Friend WithEvents labelValidoHasta As Gui.Forms.WinLabel
    Protected Friend WithEvents textboxEntidadCa As Gui.Forms.WinTextBox
    Friend WithEvents labelEntidadCa As Gui.Forms.WinLabel
    Protected Friend WithEvents textboxNif As Gui.Forms.WinTextBox
    Friend WithEvents labelnif As Gui.Forms.WinLabel
    Friend WithEvents labelArchivo As Gui.Forms.WinLabel
    Protected Friend WithEvents textboxNombreEnArchivo As Gui.Forms.WinTextBox
    Friend WithEvents labelNombreEnArchivo As Gui.Forms.WinLabel
    Friend WithEvents checkboxExcluir As Gui.Forms.WinCheckBox
    Friend WithEvents buttonOscp As Gui.Forms.WinButton
    Protected Friend WithEvents textboxFechaExclusionControl As Gui.Forms.WinTextBox
    Friend WithEvents labelFechaExclusionControl As Gui.Forms.WinLabel
    Protected Friend WithEvents textboxUsuario As Gui.Forms.WinTextBox
End Class
