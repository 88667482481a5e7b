Imports Gui
Imports Gui.Exceptions
Imports System.Windows.Forms
Imports Generic.Log.Client
Imports Generic.Log


'*
'* Summary:
'* Public class that is used to store toolbar button or combobox. It handles some "CollectionModified" events.
'*
Public Class WinToolbarButtonCollection
    Inherits System.Collections.CollectionBase

    Public Event CollectionModified() 'Rises when the list has been modified (changes, add, remove button)
    Public Event ButtonAdded(ByVal oButton As WinToolbarButton) 'Rises when a button or comboBox object has been added to the collection
    Public Event ButtonRemoved(ByVal oButton As WinToolbarButton) 'Rises when a button or comboBox object has been removed from the collection
    Public Event AllButtonsRemoved() 'Rises when all elements have been removed from the list
    Public Event ButtonClick(ByVal iIndex As Integer, ByVal oButton As WinToolbarButton, ByVal ev As System.EventArgs) 'Rises when a button has been clicked

    Default Public ReadOnly Property Item(ByVal iIndex As Integer) As WinToolbarButton
        Get
            Try
                ' An index outside 0..Count-1 fails here. The caller gets a LogSavedException
                ' after the error is logged, not the original exception.
                Item = CType(Me.List.Item(iIndex), WinToolbarButton)
            Catch ex1 As LogSavedException
                Throw ex1
            Catch ex As Exception
                Call LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
    End Property
    'End Property Item using Integer index

    '*
    '* Summary:
    '* Add an element to the list and update changes.
    '*
    '* Params:
    '* @oToolbarButton - Button that will be added
    '*
    Public Sub Add(ByVal oToolbarButton As WinToolbarButton)
        Try
            ' The button is stored before it is translated and wired. If ChangeLanguage throws, it
            ' stays in the list with no click handler, and neither event is raised.
            Me.List.Add(oToolbarButton)


            oToolbarButton.ChangeLanguage(ResourcesPool.Manager)
            AddHandler oToolbarButton.Click, AddressOf Me.ProcessClick

            ' ButtonAdded fires before CollectionModified, so listeners see the specific change
            ' first.
            RaiseEvent ButtonAdded(oToolbarButton)
            RaiseEvent CollectionModified()
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    'End Sub Add


    '*
    '* Summary:
    '* Remove an element from the list and update changes.
    '*
    '* Params:
    '* @iIndex - Index of the button that will be removed from the list
    '*
    Public Sub Remove(ByVal iIndex As Integer)
        Dim oToolButton As WinToolbarButton

        Try
            ' Valid range is 0 to Count - 1. This exception is caught below, logged and turned
            ' into a LogSavedException.
            If Not (((iIndex <= (Me.Count - 1)) AndAlso (iIndex >= 0))) Then Throw New System.IndexOutOfRangeException("Index must be between 0 and Count. Index used: " & iIndex)

            ' The button is read before RemoveAt so ButtonRemoved can still report it.
            oToolButton = CType(Me.List.Item(iIndex), WinToolbarButton)
            RemoveHandler oToolButton.Click, AddressOf Me.ProcessClick
            Me.List.RemoveAt(iIndex)
            RaiseEvent ButtonRemoved(oToolButton)
            RaiseEvent CollectionModified()
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    'End Sub Remove using index

    '*
    '* Summary:
    '* Remove an element from the list and update changes.
    '*
    '* Params:
    '* @oToolbarButton - Button or combobox that will be removed
    '*
    Public Sub Remove(ByVal oToolbarButton As WinToolbarButton)

        Try
            ' A button not in the list raises no ButtonRemoved.
            If (Me.List.IndexOf(oToolbarButton) <> -1) Then
                Me.List.Remove(oToolbarButton)
                RemoveHandler oToolbarButton.Click, AddressOf Me.ProcessClick
                RaiseEvent ButtonRemoved(oToolbarButton)
            End If
            ' This is raised even when nothing was removed.
            RaiseEvent CollectionModified()
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    'end Sub Remove using Toolbar Button

    '*
    '* Summary:
    '* Overrides the way the collection is cleared, rising custom events to notify of the collection cleaning.
    '*
    Protected Overrides Sub OnClearComplete()

        Try
            ' CollectionBase calls this after Clear has emptied the list. No ButtonRemoved is
            ' raised for the cleared buttons, only AllButtonsRemoved.
            MyBase.OnClearComplete()
            RaiseEvent AllButtonsRemoved()
            RaiseEvent CollectionModified()
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    'ENd Sub OnClearComplete

    '*
    '* Summary:
    '* Handles Click event in all the buttons in the list (if there are some "Toggle buttons", it will modify
    '* its state as well), raising a "ButtonClick" event to notify about it
    '*
    '* Params:
    '* @sender - Button that rises the event
    '* @ev - Event arguments
    '*
    Protected Overridable Sub ProcessClick(ByVal sender As System.Object, ByVal ev As System.EventArgs)
        Dim iIndexClickedButton As Integer
        Dim iBucle As Integer
        Dim oButton As WinToolbarButton
        Dim oToolBarButton As WinToolbarButton

        Try
            oToolBarButton = CType(sender, WinToolbarButton)

            ' Separators and static buttons neither change state nor raise ButtonClick.
            If Not ((oToolBarButton.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.Separator) OrElse (oToolBarButton.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.StaticButton)) Then
                iIndexClickedButton = Me.List.IndexOf(sender)
                ' Toggle buttons form groups bounded by separators, and at most one in a group
                ' stays pushed. With [T0, T1, Sep, T3], clicking T1 pushes T1 and releases T0, but
                ' leaves T3 alone.
                If (oToolBarButton.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton) Then
                    If oToolBarButton.ButtonPushed = True Then
                        oToolBarButton.ButtonPushed = False
                    Else
                        oToolBarButton.ButtonPushed = True
                    End If
                    'Unpush all the buttons bellow
                    iBucle = iIndexClickedButton - 1
                    ' The scan runs down to the nearest separator or the start of the list.
                    ' Setting -1 followed by the decrement ends the loop.
                    Do While (iBucle > -1)
                        oButton = CType(Me.List.Item(iBucle), WinToolbarButton)
                        If oButton.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.Separator Then
                            iBucle = -1
                        ElseIf oButton.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton Then
                            oButton.ButtonPushed = False
                        End If
                        iBucle = iBucle - 1
                    Loop

                    'Unpush all the buttons above
                    iBucle = iIndexClickedButton + 1
                    ' The scan runs up to the nearest separator or the end of the list.
                    Do While (iBucle < Me.List.Count)
                        oButton = CType(Me.List.Item(iBucle), WinToolbarButton)
                        If oButton.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.Separator Then
                            iBucle = Me.List.Count
                        ElseIf oButton.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton Then
                            oButton.ButtonPushed = False
                        End If
                        iBucle = iBucle + 1
                    Loop
                End If

                ' ButtonClick is raised only for buttons held in this collection.
                If Not (iIndexClickedButton = -1) Then
                    RaiseEvent ButtonClick(iIndexClickedButton, oToolBarButton, ev)
                End If
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    'End Sub ProcessClick

End Class
'*
'*End Class WinToolbarButtonCollection
'*
