' Stacks WinXPContextMenu controls down a panel and animates each one opening and closing. Menus
' are kept both in an ordered list and in the panel's Controls, and their Expand, Collapse,
' ItemCountChanged and NeedRelocation events are wired to private handlers while they belong to
' the group. RedrawMenuGroup is the single layout pass: it places visible menus in list order and
' sizes the panel, and it runs after removals, item count changes, relocation requests and every
' Refresh. ExpandMenu and CollapseMenu change the sender's height in ExpandSpeed steps while
' shifting the menus listed after it.
Imports System.Windows.Forms
Imports System.Drawing
Imports Generic

Public Class WinXPContextMenuGroup
    Inherits Gui.Forms.WinPanel
#Region " Public Interface "

    Public Sub New()
        MyBase.New()

        ' An exception that is already a LogSavedException is passed on without logging it again;
        ' any other is sent to the remote log and replaced by a new LogSavedException, so callers
        ' only ever see that type. Every member here repeats this pattern.
        Try
            ' Double buffering limits flicker while the animation loops repaint a menu many times
            ' in a row.
            Me.SetStyle(ControlStyles.DoubleBuffer, True)
            ' List order is both the stacking order and the order used to find the menus below one
            ' that is animating.
            m_oArrayMenus = New ArrayList()
        Catch ex As Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Log.LogSavedException)
        End Try
    End Sub

    Public ReadOnly Property ItemCount() As Integer
        Get
            Try
                ' Counts hidden menus too, although layout skips them.
                Return (m_oArrayMenus.Count)
            Catch ex As Log.LogSavedException
                Throw (ex)
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw (New Log.LogSavedException)
            End Try
        End Get
    End Property

    Public Property ExpandSpeed() As Integer
        Get
            Try
                ' The field starts at 0, and 0 turns the animation off, so heights jump straight
                ' to their final value.
                Return (m_iExpandConst)
            Catch ex As Log.LogSavedException
                Throw (ex)
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw (New Log.LogSavedException)
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                m_iExpandConst = value
            Catch ex As Log.LogSavedException
                Throw (ex)
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw (New Log.LogSavedException)
            End Try
        End Set
    End Property

    Public Function Item(ByVal iIndex As Integer) As WinXPContextMenu
        Try
            ' An index out of range fails in the ArrayList and reaches the caller as a
            ' LogSavedException.
            Return (DirectCast(m_oArrayMenus(iIndex), WinXPContextMenu))
        Catch ex As Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Log.LogSavedException)
        End Try
    End Function

    Public Sub AddContextMenu(ByVal oContextMenu As WinXPContextMenu)
        Try
            ' No layout pass runs here, so the new menu is placed only by the next
            ' RedrawMenuGroup, for example from Refresh.
            m_oArrayMenus.Add(oContextMenu)
            Me.Controls.Add(oContextMenu)

            ' Expand width if needed
            If (Me.Width) < (oContextMenu.Width + 16) Then
                ' The panel only grows. A 200 pixel menu in a 150 pixel panel widens it to 216,
                ' which leaves 8 pixels on each side of a menu placed at Left 8. Removing menus
                ' never shrinks the width.
                Me.Width = oContextMenu.Width + 16
            End If

            ' Add event handlers
            AddHandler oContextMenu.Expand, AddressOf ExpandMenu
            AddHandler oContextMenu.Collapse, AddressOf CollapseMenu
            AddHandler oContextMenu.ItemCountChanged, AddressOf MenuItemsChanged
            ' NeedRelocation is tied straight to a full layout pass, while Expand and Collapse
            ' pass the sender so only the menus below it are moved.
            AddHandler oContextMenu.NeedRelocation, AddressOf RedrawMenuGroup

        Catch ex As Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Log.LogSavedException)
        End Try
    End Sub

    Public Sub RemoveContextMenu(ByVal oContextMenu As WinXPContextMenu)
        Try
            ' Removing a menu that is not in the list leaves the list unchanged; the handlers are
            ' still detached and the layout is still redone.
            m_oArrayMenus.Remove(oContextMenu)
            Me.Controls.Remove(oContextMenu)
            RemoveHandler oContextMenu.Expand, AddressOf ExpandMenu
            RemoveHandler oContextMenu.Collapse, AddressOf CollapseMenu
            RemoveHandler oContextMenu.ItemCountChanged, AddressOf MenuItemsChanged
            RemoveHandler oContextMenu.NeedRelocation, AddressOf RedrawMenuGroup
            RedrawMenuGroup()
        Catch ex As Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Log.LogSavedException)
        End Try
    End Sub

    Public Sub RemoveContextMenuAt(ByVal iIndex As Integer)
        Try
            ' The menu is read before RemoveAt so its handlers can still be detached after it
            ' leaves the list.
            Dim oTempMenu As WinXPContextMenu = DirectCast(m_oArrayMenus(iIndex), WinXPContextMenu)
            Me.Controls.Remove(oTempMenu)
            m_oArrayMenus.RemoveAt(iIndex)
            RemoveHandler oTempMenu.Expand, AddressOf ExpandMenu
            RemoveHandler oTempMenu.Collapse, AddressOf CollapseMenu
            RemoveHandler oTempMenu.ItemCountChanged, AddressOf MenuItemsChanged
            RemoveHandler oTempMenu.NeedRelocation, AddressOf RedrawMenuGroup
            RedrawMenuGroup()
        Catch ex As Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Log.LogSavedException)
        End Try
    End Sub
#End Region

#Region " Private Code "
    ' Private vars
    Private m_oArrayMenus As ArrayList
    Private m_iExpandConst As Integer

    ''' <summary>
    ''' Example: visible menus of heights 40 and 60 get tops 8 and 56, and the panel height becomes
    ''' 8+40+8+60+8 = 124. An empty list, or one with only hidden menus, leaves the panel 8 pixels
    ''' high.
    ''' </summary>
    Private Sub RedrawMenuGroup()
        Try
            ' Suspending layout makes all the moves count as one layout, which ResumeLayout(True)
            ' then performs.
            SuspendLayout()
            Dim iPosY As Integer = 8
            For i As Integer = 0 To (m_oArrayMenus.Count - 1)
                Dim oContextMenu As WinXPContextMenu = DirectCast(m_oArrayMenus(i), WinXPContextMenu)
                If oContextMenu.Visible Then
                    oContextMenu.Top = iPosY
                    oContextMenu.Left = 8
                    iPosY += 8 + oContextMenu.Height
                End If
            Next
            Height = iPosY
            ResumeLayout(True)
        Catch ex As Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Log.LogSavedException)
        End Try
    End Sub

    Private Sub ExpandMenu(ByVal sender As Object)
        Try
            Dim oContextMenu As WinXPContextMenu = DirectCast(sender, WinXPContextMenu)
            ' If the sender is not in the list, IndexOf gives -1 and the loop below starts at 0,
            ' so every listed menu is moved.
            Dim iMenuIndex As Integer = m_oArrayMenus.IndexOf(oContextMenu)

            ' Expand selected menu
            If m_iExpandConst <> 0 Then

                ' The loop stops while a full step would still overshoot. With height 20, expanded
                ' height 100 and speed 30, the height goes to 50 and then 80, where 80 < 70 is
                ' false and the loop ends.
                While (oContextMenu.Height < oContextMenu.iExpandedHeight - m_iExpandConst)

                    ' Move all menus below selected one
                    For i As Integer = (iMenuIndex + 1) To (m_oArrayMenus.Count - 1)
                        Dim oMenu As WinXPContextMenu = DirectCast(m_oArrayMenus(i), WinXPContextMenu)
                        With oMenu
                            .Top += m_iExpandConst
                        End With
                    Next

                    ' Redraw selected menu
                    With oContextMenu
                        .Height += m_iExpandConst
                    End With
                    ' Refresh paints each step at once, so the growth is visible even though the
                    ' loop holds the UI thread until it ends.
                    oContextMenu.Refresh()
                End While
            End If
            ' The height is set to the exact target whatever the step size; when the speed is 0,
            ' this is the only change made.
            oContextMenu.Height = oContextMenu.iExpandedHeight
        Catch ex As Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Log.LogSavedException)
        End Try
    End Sub

    Private Sub CollapseMenu(ByVal sender As Object)
        Try
            Dim oContextMenu As WinXPContextMenu = DirectCast(sender, WinXPContextMenu)
            Dim iMenuIndex As Integer = m_oArrayMenus.IndexOf(oContextMenu)

            ' Collapse selected menu
            If m_iExpandConst <> 0 Then

                ' This mirrors the expand loop. With height 100, collapsed height 20 and speed 30,
                ' the height goes to 70 and then 40, stops because 40 > 50 is false, and is then
                ' set to 20.
                While (oContextMenu.Height > oContextMenu.iCollapsedHeight + m_iExpandConst)

                    ' Move all menus below selected one
                    For i As Integer = (iMenuIndex + 1) To (m_oArrayMenus.Count - 1)
                        Dim oMenu As WinXPContextMenu = DirectCast(m_oArrayMenus(i), WinXPContextMenu)
                        With oMenu
                            .Top -= m_iExpandConst
                        End With
                    Next

                    ' Redraw collapsing menu
                    With oContextMenu
                        .Height -= m_iExpandConst
                    End With
                    oContextMenu.Refresh()
                End While
            End If
            oContextMenu.Height = oContextMenu.iCollapsedHeight
        Catch ex As Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Log.LogSavedException)
        End Try
    End Sub

    Private Sub MenuItemsChanged()
        Try
            ' A change in item count can change a menu's height, so every visible menu is placed
            ' again.
            RedrawMenuGroup()
        Catch ex As Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Log.LogSavedException)
        End Try
    End Sub

    Protected Overrides Sub OnCreateControl()
        Try
            ' Lays out the menus once the control is first created, through the overridden
            ' Refresh.
            Refresh()
        Catch ex As Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Log.LogSavedException)
        End Try
    End Sub

    Public Overrides Sub Refresh()
        Try
            ' The layout runs before the base repaint, so painting uses the current positions and
            ' panel height.
            RedrawMenuGroup()
            MyBase.Refresh()
        Catch ex As Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Log.LogSavedException)
        End Try
    End Sub

#End Region

#Region " Color Changing "
    Private m_AllowChangeColor As Boolean
    Public Property AllowChangeColor() As Boolean
        Get
            Try
                Return m_AllowChangeColor
            Catch ex As Log.LogSavedException
                Throw (ex)
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw (New Log.LogSavedException)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                m_AllowChangeColor = Value
            Catch ex As Log.LogSavedException
                Throw (ex)
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, CStr(Value))
                Throw (New Log.LogSavedException)
            End Try
        End Set
    End Property

    Public Overrides Sub ChangeColor()
        Try
            ' The menus are children too, so each child that implements IColorChanged and is not
            ' disposed recolors itself. After that, Refresh lays out and repaints the group.
            For Each ctl As Control In Controls
                If TypeOf ctl Is IColorChanged Then
                    If Not (ctl.IsDisposed) Then CType(ctl, IColorChanged).ChangeColor()
                End If
            Next
            Refresh()
        Catch ex As Log.LogSavedException
            Throw (ex)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Log.LogSavedException)
        End Try
    End Sub
#End Region

End Class
