' A picture-based toolbar button whose style decides how it reacts to the mouse. Each mouse
' handler picks one of three images inherited from the base class (normal, hover and down), then
' calls the matching base handler and Refresh. Push and drop-down buttons switch between hover and
' down images, and toggle buttons also check the pushed flag. Separator and static buttons skip
' the image switch. A drop-down button opens its context menu on mouse up, and clicks on the
' menu's items return through ProcessMenuItemClick to bring back the normal image. Errors are
' logged remotely and rethrown as LogSavedException.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports Generic.Log.Client
Imports Generic.Log
Imports Generic.Resources

Public Class WinToolbarButton


   Inherits WinImageButton
   Public Enum WinToolBarButtonStyle
      PushButton = 0
      ToggleButton = 1
      Separator = 2
      DropDownButton = 3
      StaticButton = 4
   End Enum
   ''' <summary>
   ''' Set to PushButton by the constructor; every mouse handler branches on it.
   ''' </summary>
   Dim m_iButtonStyle As WinToolBarButtonStyle
   Dim m_oContextMenu As WinContextMenu
   ''' <summary>
   ''' Changes images only for ToggleButton style; for other styles it is stored but never shown.
   ''' </summary>
   Dim m_bButtonPushed As Boolean

   Sub New()
      MyBase.New()
      Try
         m_iButtonStyle = WinToolBarButtonStyle.PushButton
         m_oContextMenu = Nothing
         m_bButtonPushed = False
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try
   End Sub
   Public Property ButtonStyle() As WinToolBarButtonStyle
      Get
         Try
            Return m_iButtonStyle
         Catch ex As LogSavedException
            Throw ex
         Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
         End Try
      End Get
      Set(ByVal value As WinToolBarButtonStyle)
         Try
            m_iButtonStyle = value
            ' Separator loads the shared separator bitmap as the normal image and stretches it to
            ' the button size, while every other style centres its image. Only the separator and
            ' static styles set the cursor back to Default here.
            If (m_iButtonStyle = WinToolBarButtonStyle.Separator) Then
               m_imgButton = ResourcesPool.GetBitmap("imgToolbarSeparator")
               SizeMode = PictureBoxSizeMode.StretchImage
            Else
               SizeMode = PictureBoxSizeMode.CenterImage
            End If
            If (m_iButtonStyle = WinToolBarButtonStyle.Separator OrElse m_iButtonStyle = WinToolBarButtonStyle.StaticButton) Then
               Cursor = Cursors.Default
            End If
         Catch ex As LogSavedException
            Throw ex
         Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
         End Try
      End Set
   End Property
   ''' <summary>
   ''' Shadows the inherited ContextMenu, so the menu is kept in this button's own field and is
   ''' opened by OnMouseUp.
   ''' </summary>
   Public Shadows Property ContextMenu() As WinContextMenu
      Get
         Try
            Return m_oContextMenu
         Catch ex As LogSavedException
            Throw ex
         Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
         End Try
      End Get
      Set(ByVal value As WinContextMenu)
         Try
            Dim oMenu As WinMenuItem
            Dim i As Int32
            m_oContextMenu = value
            'Add the click event to the menuItems
            If (Not m_oContextMenu Is Nothing) Then
               ' Each item must be a WinMenuItem, because any other item type fails the cast,
               ' which is logged and rethrown as LogSavedException. Items added to the menu after
               ' this assignment get no handler, and assigning Nothing just clears the field.
               For i = 0 To m_oContextMenu.MenuItems.Count - 1
                  oMenu = CType(m_oContextMenu.MenuItems(i), WinMenuItem)
                  AddHandler oMenu.Click, AddressOf ProcessMenuItemClick
               Next
            End If
         Catch ex As LogSavedException
            Throw ex
         Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
         End Try
      End Set
   End Property
   Public Property ButtonPushed() As Boolean
      Get
         Try
            Return m_bButtonPushed
         Catch ex As LogSavedException
            Throw ex
         Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
         End Try
      End Get
      Set(ByVal value As Boolean)
         Try
            m_bButtonPushed = value
            ' Only a toggle button shows the pushed state, with True showing the down image and
            ' False the normal one; Refresh runs for every style.
            If (m_bButtonPushed = True AndAlso m_iButtonStyle = WinToolBarButtonStyle.ToggleButton) Then
               Image = m_imgButtonDown
            ElseIf (m_bButtonPushed = False AndAlso m_iButtonStyle = WinToolBarButtonStyle.ToggleButton) Then
               Image = m_imgButton
            End If
            Refresh()
         Catch ex As LogSavedException
            Throw ex
         Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
         End Try
      End Set
   End Property

   Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
      Try
         BaseMouseEnter(e)
         ' A pushed toggle button keeps its down image on hover so the pushed state stays visible,
         ' and an unpushed one shows the hover image. A switch is skipped when the chosen image is
         ' Nothing, which leaves the current image in place.
         If (m_iButtonStyle = WinToolBarButtonStyle.PushButton OrElse m_iButtonStyle = WinToolBarButtonStyle.DropDownButton) Then
            If (Not m_imgButtonOver Is Nothing) Then
               Image = m_imgButtonOver
            End If
         ElseIf (m_iButtonStyle = WinToolBarButtonStyle.ToggleButton) Then
            If (m_bButtonPushed = True) Then
               If (Not m_imgButtonDown Is Nothing) Then
                  Image = m_imgButtonDown
               End If
            Else
               If (Not m_imgButtonOver Is Nothing) Then
                  Image = m_imgButtonOver
               End If
            End If
         End If
         Refresh()
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try
   End Sub
   Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
      Try
         BaseMouseLeave(e)
         ' Push and drop-down buttons go back to the normal image when the pointer leaves, and a
         ' toggle button goes back to whichever image matches its pushed flag.
         If (m_iButtonStyle = WinToolBarButtonStyle.PushButton OrElse m_iButtonStyle = WinToolBarButtonStyle.DropDownButton) Then
            If (Not m_imgButton Is Nothing) Then
               Image = m_imgButton
            End If
         ElseIf (m_iButtonStyle = WinToolBarButtonStyle.ToggleButton) Then
            If (m_bButtonPushed = True) Then
               If (Not m_imgButtonDown Is Nothing) Then
                  Image = m_imgButtonDown
               End If
            Else
               If (Not m_imgButton Is Nothing) Then
                  Image = m_imgButton
               End If
            End If
         End If
         Refresh()
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try
   End Sub
   Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
      Try
         ' Repeats the enter logic on every move, so the chosen image is applied again each time.
         ' Unlike in enter and leave, the image is chosen here before the base handler runs.
         If (m_iButtonStyle = WinToolBarButtonStyle.PushButton OrElse m_iButtonStyle = WinToolBarButtonStyle.DropDownButton) Then
            If (Not m_imgButtonOver Is Nothing) Then
               Image = m_imgButtonOver
            End If
         ElseIf (m_iButtonStyle = WinToolBarButtonStyle.ToggleButton) Then
            If (m_bButtonPushed = True) Then
               If (Not m_imgButtonDown Is Nothing) Then
                  Image = m_imgButtonDown
               End If
            Else
               If (Not m_imgButtonOver Is Nothing) Then
                  Image = m_imgButtonOver
               End If
            End If
         End If
         BaseMouseMove(e)
         Refresh()
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try
   End Sub
   Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
      Try
         ' A push button shows the hover image again on release, because the pointer is normally
         ' still over it.
         If (m_iButtonStyle = WinToolBarButtonStyle.PushButton) Then
            If (Not m_imgButtonOver Is Nothing) Then
               Me.Image = m_imgButtonOver
            End If
         ElseIf (m_iButtonStyle = WinToolBarButtonStyle.ToggleButton) Then
            ' The image follows the pushed flag as it stands before BaseMouseUp runs. A pushed
            ' toggle released inside the bounds shows hover, released outside it shows normal, and
            ' an unpushed toggle shows down. The bounds include their edges, so with Width 24 a
            ' release at X = 24 counts as inside.
            If (m_bButtonPushed = True) Then
               If (e.X >= 0 AndAlso e.X <= Width AndAlso e.Y >= 0 AndAlso e.Y <= Height) Then
                  If (Not m_imgButtonOver Is Nothing) Then
                     Me.Image = m_imgButtonOver
                  End If
               Else
                  If (Not m_imgButton Is Nothing) Then
                     Me.Image = m_imgButton
                  End If
               End If
            Else
               If (Not m_imgButtonDown Is Nothing) Then
                  Me.Image = m_imgButtonDown
               End If
            End If
         ElseIf (m_iButtonStyle = WinToolBarButtonStyle.DropDownButton) Then
            ' The menu opens only when a down image exists. The down image is painted with Refresh
            ' first, and the menu is then placed at (0, Height) in the button's coordinates, just
            ' below its left edge.
            If (Not m_imgButtonDown Is Nothing) Then
               Me.Image = m_imgButtonDown
               Me.Refresh()
               If (Not m_oContextMenu Is Nothing) Then
                  ContextMenu.Show(Me, New Point(0, Height))
               End If
            End If
         End If
         BaseMouseUp(e)
         Refresh()
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try
   End Sub
   Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
      Try
         ' Every style except Separator and StaticButton shows the down image when pressed.
         If (m_iButtonStyle = WinToolBarButtonStyle.PushButton OrElse _
             m_iButtonStyle = WinToolBarButtonStyle.DropDownButton OrElse _
             m_iButtonStyle = WinToolBarButtonStyle.ToggleButton) Then
            If (Not m_imgButtonDown Is Nothing) Then
               Me.Image = m_imgButtonDown
            End If
         End If
         BaseMouseDown(e)
         Refresh()
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try
   End Sub
   ''' <summary>
   ''' The ContextMenu setter attaches this to each menu item. Once an item is chosen, it puts back
   ''' the normal image in place of the down image the drop-down was showing.
   ''' </summary>
   Protected Overridable Sub ProcessMenuItemClick(ByVal sender As Object, ByVal ev As EventArgs)
      Try
         If (Not m_imgButton Is Nothing) Then
            Image = m_imgButton
         End If
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try
   End Sub

End Class
