Option Strict On
Option Explicit On 

Imports Gui
Imports Gui.Forms

Partial Public Class FormExpedienteResumenDatosTecnicos
    Inherits WinForm

#Region "Form Initialize Components"

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "WinControls generados"

    Friend WithEvents listViewDatosTecnicos As Forms.WinListView
    Friend WithEvents buttonPrev As WinButton
    Friend WithEvents buttonNext As WinButton

#End Region

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.listViewDatosTecnicos = New Forms.WinListView
        Me.buttonNext = New WinButton
        Me.buttonPrev = New WinButton
        Me.SuspendLayout()
        '
        'listViewDatosTecnicos
        '
        Me.listViewDatosTecnicos.AllowColumnReorder = True
        Me.listViewDatosTecnicos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.listViewDatosTecnicos.BackColor = System.Drawing.Color.White
        Me.listViewDatosTecnicos.Cursor = System.Windows.Forms.Cursors.Default
        Me.listViewDatosTecnicos.FullRowSelect = True
        Me.listViewDatosTecnicos.Location = New System.Drawing.Point(8, 16)
        Me.listViewDatosTecnicos.Name = "listViewDatosTecnicos"
        Me.listViewDatosTecnicos.ResourceKeyForToolTip = Nothing
        Me.listViewDatosTecnicos.ShowHandCursor = False
        Me.listViewDatosTecnicos.Size = New System.Drawing.Size(912, 232)
        Me.listViewDatosTecnicos.TabIndex = 24
        Me.listViewDatosTecnicos.View = System.Windows.Forms.View.Details
        '
        'buttonNext
        '
        Me.buttonNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.buttonNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonNext.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonNext.Location = New System.Drawing.Point(856, 256)
        Me.buttonNext.Name = "buttonNext"
        Me.buttonNext.ResourceKeyForBgImage = Nothing
        Me.buttonNext.ResourceKeyForTooltip = Nothing
        Me.buttonNext.Size = New System.Drawing.Size(56, 24)
        Me.buttonNext.TabIndex = 24
        Me.buttonNext.Text = ">"
        '
        'buttonPrev
        '
        Me.buttonPrev.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.buttonPrev.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonPrev.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonPrev.Location = New System.Drawing.Point(792, 256)
        Me.buttonPrev.Name = "buttonPrev"
        Me.buttonPrev.ResourceKeyForBgImage = Nothing
        Me.buttonPrev.ResourceKeyForTooltip = Nothing
        Me.buttonPrev.Size = New System.Drawing.Size(56, 24)
        Me.buttonPrev.TabIndex = 23
        Me.buttonPrev.Text = "<"
        '
        'FormExpedienteResumenDatosTecnicos
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(928, 286)
        Me.Controls.Add(Me.listViewDatosTecnicos)
        Me.Controls.Add(Me.buttonPrev)
        Me.Controls.Add(Me.buttonNext)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormExpedienteResumenDatosTecnicos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FormExpedienteResumenDatosTecnicos"
        Me.Controls.SetChildIndex(Me.buttonNext, 0)
        Me.Controls.SetChildIndex(Me.buttonPrev, 0)
        Me.Controls.SetChildIndex(Me.listViewDatosTecnicos, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
