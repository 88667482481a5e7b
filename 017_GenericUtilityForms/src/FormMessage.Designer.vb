Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports Gui.Forms
Imports Gui

Partial Class FormMessage
    Inherits Gui.Forms.WinForm

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Public WithEvents WinPictureBoxEncabezado As Gui.Forms.WinPictureBox
    Public WithEvents winButtonAceptar As Gui.Forms.WinButton
    Friend WithEvents winButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents WinTextBoxAviso As Gui.Forms.WinTextBox

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.WinTextBoxAviso = New Gui.Forms.WinTextBox()
        Me.winButtonAceptar = New Gui.Forms.WinButton()
        Me.winButtonCancelar = New Gui.Forms.WinButton()
        Me.WinPictureBoxEncabezado = New Gui.Forms.WinPictureBox()
        Me.SuspendLayout()
        '
        'WinTextBoxAviso
        '
        Me.WinTextBoxAviso.AllowChangeColor = False
        Me.WinTextBoxAviso.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxAviso.DecimalNumber = 0
        Me.WinTextBoxAviso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxAviso.Location = New System.Drawing.Point(16, 80)
        Me.WinTextBoxAviso.Multiline = True
        Me.WinTextBoxAviso.Name = "WinTextBoxAviso"
        Me.WinTextBoxAviso.NumberOfDecimalDigits = 2
        Me.WinTextBoxAviso.ReadOnly = True
        Me.WinTextBoxAviso.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxAviso.Size = New System.Drawing.Size(464, 296)
        Me.WinTextBoxAviso.StoreDecimalNumber = False
        Me.WinTextBoxAviso.TabIndex = 22
        Me.WinTextBoxAviso.TabStop = False
        Me.WinTextBoxAviso.Text = ""
        '
        'winButtonAceptar
        '
        Me.winButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.winButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.winButtonAceptar.Location = New System.Drawing.Point(152, 384)
        Me.winButtonAceptar.Name = "winButtonAceptar"
        Me.winButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.winButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.winButtonAceptar.Size = New System.Drawing.Size(66, 24)
        Me.winButtonAceptar.TabIndex = 0
        Me.winButtonAceptar.Text = "Aceptar"
        '
        'winButtonCancelar
        '
        Me.winButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.winButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.winButtonCancelar.Location = New System.Drawing.Point(224, 384)
        Me.winButtonCancelar.Name = "winButtonCancelar"
        Me.winButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.winButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.winButtonCancelar.Size = New System.Drawing.Size(112, 24)
        Me.winButtonCancelar.TabIndex = 1
        Me.winButtonCancelar.Text = "Recordar más tarde"
        '
        'WinPictureBoxEncabezado
        '
        Me.WinPictureBoxEncabezado.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinPictureBoxEncabezado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPictureBoxEncabezado.Location = New System.Drawing.Point(0, 0)
        Me.WinPictureBoxEncabezado.Name = "WinPictureBoxEncabezado"
        Me.WinPictureBoxEncabezado.ResourceKeyForTooltip = Nothing
        Me.WinPictureBoxEncabezado.Size = New System.Drawing.Size(515, 65)
        Me.WinPictureBoxEncabezado.TabIndex = 26
        Me.WinPictureBoxEncabezado.TabStop = False
        '
        'FormMessage
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(498, 422)
        Me.Controls.Add(Me.WinPictureBoxEncabezado)
        Me.Controls.Add(Me.winButtonAceptar)
        Me.Controls.Add(Me.winButtonCancelar)
        Me.Controls.Add(Me.WinTextBoxAviso)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMessage"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Tortafen Estudio"
        Me.Controls.SetChildIndex(Me.WinTextBoxAviso, 0)
        Me.Controls.SetChildIndex(Me.winButtonCancelar, 0)
        Me.Controls.SetChildIndex(Me.winButtonAceptar, 0)
        Me.Controls.SetChildIndex(Me.WinPictureBoxEncabezado, 0)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
