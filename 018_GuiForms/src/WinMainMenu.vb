' Main menu that relabels itself for the current language by passing ChangeLanguage on to each
' top-level item.
Imports Generic.Resources
Imports Generic.Log.Client
Imports Generic.Log

Public Class WinMainMenu
    Inherits System.Windows.Forms.MainMenu
    Implements Generic.Resources.IMultiLanguage

#Region "ChangeLanguage section"

    Public Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool) Implements Generic.Resources.IMultiLanguage.ChangeLanguage

        Dim oMenuItemEnumerator As IEnumerator
        Dim oMenuItem As WinMenuItem

        Try
            oMenuItemEnumerator = Me.MenuItems.GetEnumerator()
            While oMenuItemEnumerator.MoveNext()
                ' Each top-level item must be a WinMenuItem; any other type fails this cast, which
                ' is logged and rethrown as LogSavedException.
                oMenuItem = oMenuItemEnumerator.Current
                oMenuItem.ChangeLanguage(oMultiLanguage)
            End While
        Catch exLogSaved As Generic.Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            ' The active language is passed as the extra log argument.
            SaveErrorInRemoteLogFile(ex, ResourcesPool.ActualLanguage)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

End Class
