''' <summary>
''' Asks what to do with pending changes: save them (Accept), discard them (Reject) or stay
''' (Cancel). The caller reads ReturnValue after ShowDialog.
''' </summary>
Public Class FormDoUndoCancel
    Inherits Gui.Forms.WinForm

    Public Enum ReturnType
        Accept
        Reject
        Cancel
    End Enum

    Friend WithEvents labelMessage As Gui.Forms.WinLabel
    Friend WithEvents btAccept As Gui.Forms.WinButton
    Friend WithEvents btReject As Gui.Forms.WinButton
    Friend WithEvents btCancel As Gui.Forms.WinButton
    Private m_oCode As FormDoUndoCancelCode
    ''' <summary>
    ''' Starts as Cancel. Cancel is what the caller reads when no button handler has set another
    ''' value.
    ''' </summary>
    Private m_iReturnValue As ReturnType = ReturnType.Cancel

    Public Sub New(ByVal sMessage As String)
        MyBase.New()
        InitializeComponent()
        ' All three button handlers forward to this object, so it is created before the form can
        ' be shown.
        m_oCode = New FormDoUndoCancelCode(Me)
        m_oCode.SetResourceKeys()
        labelMessage.Text = sMessage
    End Sub

    Private Sub InitializeComponent()
        Me.labelMessage = New Gui.Forms.WinLabel
        Me.btAccept = New Gui.Forms.WinButton
        Me.btReject = New Gui.Forms.WinButton
        Me.btCancel = New Gui.Forms.WinButton
        Me.SuspendLayout()
        Me.labelMessage.Name = "labelMessage"
        Me.btAccept.Name = "btAccept"
        Me.btReject.Name = "btReject"
        Me.btCancel.Name = "btCancel"
        Me.labelMessage.Location = New Point(12, 12)
        Me.labelMessage.Size = New Size(366, 48)
        Me.btAccept.Location = New Point(12, 70)
        Me.btAccept.Size = New Size(118, 26)
        Me.btReject.Location = New Point(136, 70)
        Me.btReject.Size = New Size(118, 26)
        Me.btCancel.Location = New Point(260, 70)
        Me.btCancel.Size = New Size(118, 26)
        Me.ClientSize = New Size(390, 108)
        Me.Controls.AddRange(New Control() {Me.labelMessage, Me.btAccept, Me.btReject, Me.btCancel})
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Name = "FormDoUndoCancel"
        Me.ResumeLayout(False)
    End Sub

    Public Property ReturnValue() As ReturnType
        Get
            Return m_iReturnValue
        End Get
        Set(ByVal Value As ReturnType)
            m_iReturnValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Each click handler passes sender and e on unchanged and leaves the result to the code
    ''' object.
    ''' </summary>
    Private Sub btAccept_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btAccept.Click
        m_oCode.btAccept_Click(sender, e)
    End Sub

    Private Sub btReject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btReject.Click
        m_oCode.btReject_Click(sender, e)
    End Sub

    Private Sub btCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btCancel.Click
        m_oCode.btCancel_Click(sender, e)
    End Sub

End Class
