''' <summary>
''' Tab header of a WinTabControl for one open WinForm: the form itself stays an MDI child and
''' the page only carries its caption; FormToShow is the form the tab brings to the front.
''' </summary>
Public Class WinTabPage
    Inherits TabPage

    Private m_frmFormToShow As WinForm

    Public Sub New(ByVal frm As WinForm)
        MyBase.New()
        m_frmFormToShow = frm
        Me.Text = frm.Text
        ' WinForm.Text keeps the tab caption in step while the form is in this tab.
        frm.oWTPCurrentTab = Me
        AddHandler frm.Closed, AddressOf FormToShow_Closed
    End Sub

    ''' <summary>
    ''' A form closed while in its tab (its close button, Cerrar todo) takes the tab out, so the
    ''' control raises ZeroTabsLeft when it was the last one.
    ''' </summary>
    Private Sub FormToShow_Closed(ByVal sender As Object, ByVal e As EventArgs)
        Dim oTabs As WinTabControl = TryCast(Me.Parent, WinTabControl)
        If oTabs IsNot Nothing Then oTabs.RemoveTab(Me)
    End Sub

    Public ReadOnly Property FormToShow() As WinForm
        Get
            Return m_frmFormToShow
        End Get
    End Property

End Class
