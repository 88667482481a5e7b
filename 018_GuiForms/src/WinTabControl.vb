''' <summary>
''' Tab strip of the MDI window: one WinTabPage per open form. Selecting a tab shows its form
''' and hides the others, raising BeforeVisibleFormChanged and AfterVisibleFormChanged around
''' the change; removing the last tab raises ZeroTabsLeft.
''' </summary>
Public Class WinTabControl
    Inherits TabControl

    ''' <summary>Index of the tab selected before the current one (-1 when none).</summary>
    Public iPreviousSelectedIndex As Integer = -1

    Public Event BeforeVisibleFormChanged(ByVal visibleForm As WinForm)
    Public Event AfterVisibleFormChanged(ByVal visibleForm As WinForm)
    Public Event ZeroTabsLeft(ByVal sender As Object)

    ''' <summary>
    ''' Adds a tab for the form and selects it, so the form is shown.
    ''' </summary>
    Public Sub AddTab(ByVal frm As WinForm)
        Try
            Dim oPage As New WinTabPage(frm)
            Me.TabPages.Add(oPage)
            If Me.SelectedTab Is oPage Then
                ShowSelectedForm()
            Else
                Me.SelectedTab = oPage
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Takes the tab out; the caller closes its form. With no tab left ZeroTabsLeft is raised.
    ''' </summary>
    Public Sub RemoveTab(ByVal oPage As WinTabPage)
        Try
            oPage.FormToShow.oWTPCurrentTab = Nothing
            ' Mono raises ControlRemoved (the main window then selects a tab) before it moves its selection off the page
            ' taken out: the last tab selected would be read past the end, so the selection goes first to the last but one.
            If Me.SelectedIndex = Me.TabCount - 1 Then Me.SelectedIndex = Me.TabCount - 2
            Me.TabPages.Remove(oPage)
            If Me.TabCount = 0 Then
                RaiseEvent ZeroTabsLeft(Me)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Protected Overrides Sub OnDeselecting(ByVal e As TabControlCancelEventArgs)
        iPreviousSelectedIndex = e.TabPageIndex
        MyBase.OnDeselecting(e)
    End Sub

    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
        MyBase.OnSelectedIndexChanged(e)
        ShowSelectedForm()
    End Sub

    Private Sub ShowSelectedForm()
        Dim oPage As WinTabPage = TryCast(Me.SelectedTab, WinTabPage)
        If oPage Is Nothing Then Return
        Dim frm As WinForm = oPage.FormToShow
        RaiseEvent BeforeVisibleFormChanged(frm)
        For Each oOther As TabPage In Me.TabPages
            If oOther IsNot oPage AndAlso TypeOf oOther Is WinTabPage Then
                DirectCast(oOther, WinTabPage).FormToShow.Hide()
            End If
        Next
        frm.Show()
        frm.BringToFront()
        RaiseEvent AfterVisibleFormChanged(frm)
    End Sub

End Class
