' Builds the dialog entirely in code. The two check boxes hold its only state. Tipo1 and Tipo2
' read and write the boxes directly, so values set before the form is shown appear checked, and
' values read after it closes are whatever the user left.
Imports Gui.Forms

''' <summary>
''' Asks which kinds of envelope-only elements a job has (the "solo envolvente" check of the 2016
''' technical data screen): two check boxes, Aceptar and Cancelar. Tipo1 and Tipo2 carry the choice in
''' and out; Aceptar closes with OK and Cancelar with Cancel.
''' </summary>
Public Class FormSeleccionTipoElementosSoloEnvolvente
    Inherits WinForm

    Friend WithEvents CheckBoxTipo1 As WinCheckBox
    Friend WithEvents CheckBoxTipo2 As WinCheckBox
    Friend WithEvents ButtonAceptar As WinButton
    Friend WithEvents ButtonCancelar As WinButton

    Public Sub New()
        MyBase.New()
        Me.CheckBoxTipo1 = New WinCheckBox
        Me.CheckBoxTipo2 = New WinCheckBox
        Me.ButtonAceptar = New WinButton
        Me.ButtonCancelar = New WinButton
        ' Layout stays suspended while the four controls get their positions and sizes.
        ' ResumeLayout(False) at the end resumes it without forcing an immediate layout pass.
        Me.SuspendLayout()
        Me.CheckBoxTipo1.Location = New Point(16, 16)
        Me.CheckBoxTipo1.Size = New Size(360, 24)
        Me.CheckBoxTipo1.ResourceKeyForText = "TextElementosSoloEnvolventeTipo1"
        Me.CheckBoxTipo2.Location = New Point(16, 48)
        Me.CheckBoxTipo2.Size = New Size(360, 24)
        Me.CheckBoxTipo2.ResourceKeyForText = "TextElementosSoloEnvolventeTipo2"
        Me.ButtonAceptar.Location = New Point(196, 88)
        Me.ButtonAceptar.Size = New Size(86, 26)
        Me.ButtonAceptar.ResourceKeyForText = "TextAceptar"
        ' A button's DialogResult closes a modal dialog with that result when clicked, so neither
        ' button needs a Click handler.
        Me.ButtonAceptar.DialogResult = DialogResult.OK
        Me.ButtonCancelar.Location = New Point(290, 88)
        Me.ButtonCancelar.Size = New Size(86, 26)
        Me.ButtonCancelar.ResourceKeyForText = "TextCancelar"
        Me.ButtonCancelar.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {Me.CheckBoxTipo1, Me.CheckBoxTipo2, Me.ButtonAceptar, Me.ButtonCancelar})
        ' With these two set, Enter acts as Aceptar and Esc acts as Cancelar.
        Me.AcceptButton = Me.ButtonAceptar
        Me.CancelButton = Me.ButtonCancelar
        ' The buttons end at 290 + 86 = 376, leaving the same 16 px right margin as the check
        ' boxes' left margin. The button bottom at 88 + 26 = 114 leaves 12 px below.
        Me.ClientSize = New Size(392, 126)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ResourceKeyForText = "TextTrabajoSoloElementosEnvolvente"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' There is no backing field, so the check box itself is the stored value.
    ''' </summary>
    Public Property Tipo1() As Boolean
        Get
            Return Me.CheckBoxTipo1.Checked
        End Get
        Set(ByVal value As Boolean)
            Me.CheckBoxTipo1.Checked = value
        End Set
    End Property

    Public Property Tipo2() As Boolean
        Get
            Return Me.CheckBoxTipo2.Checked
        End Get
        Set(ByVal value As Boolean)
            Me.CheckBoxTipo2.Checked = value
        End Set
    End Property

End Class
