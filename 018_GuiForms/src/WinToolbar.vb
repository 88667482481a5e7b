' Hosts a row or column of toolbar buttons on a panel and lays them out each time it paints. The
' button collection is the shared state. Its add, remove and clear events mirror buttons into the
' panel's Controls, any change to it triggers Refresh, and the repaint in OnPaint then moves every
' button into place. Clicks from the collection are raised again as the toolbar's own ButtonClick
' event. Each handler logs unexpected exceptions remotely and rethrows them as LogSavedException,
' while a LogSavedException that was already logged passes through unchanged, so one failure is
' logged once.
Imports System.Windows.Forms
Imports Generic.Log.Client
Imports Generic.Log
Imports System.Configuration

Public Class WinToolbar


   Inherits WinPanel
   ''' <summary>
   ''' Declared WithEvents so the Handles clauses below receive the collection's add, remove, clear,
   ''' change and click events.
   ''' </summary>
   Public WithEvents ToolbarButtons As WinToolbarButtonCollection
   Public Event ButtonClick(ByVal sender As WinToolbarButton, ByVal iButtonIndex As Int32, ByVal ev As EventArgs)
   Dim m_iButtonSpaceWidth As Int32
   Private Const KEY_BUTTON_SPACE_WIDTH As String = "ButtonSpaceWidth"
   Private Const DEFAULT_BUTTON_SPACE_WIDTH As Integer = 5
   Dim m_bDocktoolbar As Boolean = True
   ''' <summary>
   ''' Turning this off sets Dock to None at once; turning it back on only stores the flag and
   ''' leaves Dock as it is.
   ''' </summary>
   Public Property Docktoolbar() As Boolean
      Get
         Return m_bDocktoolbar
      End Get
      Set(ByVal value As Boolean)
         m_bDocktoolbar = value
         If Not value Then
            Dock = DockStyle.None
         End If
      End Set
   End Property
   Public Property ButtonSpaceWidth() As Int32
      Get
         Return m_iButtonSpaceWidth
      End Get
      Set(ByVal value As Int32)
         m_iButtonSpaceWidth = value
      End Set
   End Property

   Sub New()
      MyBase.New()
      Try

         ' The field still holds its initializer here, so a new toolbar always starts docked to
         ' the top.
         If m_bDocktoolbar = True Then
            Me.Dock = DockStyle.Top

         Else
            Me.Dock = DockStyle.None
         End If
         Dim sKeyValue As String
         ' A numeric setting such as "12" gives a spacing of 12, while a missing, empty or
         ' non-numeric value falls back to 5. IsNumeric also accepts decimals, which CInt rounds,
         ' so "7.6" gives 8.
         sKeyValue = ConfigurationSettings.AppSettings.Get(KEY_BUTTON_SPACE_WIDTH)
         If Not (sKeyValue = "" OrElse Not IsNumeric(sKeyValue)) Then
            m_iButtonSpaceWidth = CInt(sKeyValue)
         Else
            m_iButtonSpaceWidth = DEFAULT_BUTTON_SPACE_WIDTH
         End If
         ToolbarButtons = New WinToolbarButtonCollection
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try
   End Sub

   Private Sub ToolbarButtons_CollectionModified() Handles ToolbarButtons.CollectionModified
      Try
         ' Repainting is what moves the buttons, because the layout is done in OnPaint.
         Refresh()
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try
   End Sub

   ''' <summary>
   ''' Buttons are placed before the base paint, and ButtonSpaceWidth serves as both the outer
   ''' margin and the gap between buttons. Top, Bottom, None and Fill docking set them left to right
   ''' at Top = spacing, while Left or Right docking stacks them downward. With spacing 5 and widths
   ''' 20 and 30, Left becomes 5 and then 30, and the running position ends at 65.
   ''' </summary>
   Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
      Dim iSideBarPosition As Int32
      Dim i As Int32
      Try
         iSideBarPosition = m_iButtonSpaceWidth
         For i = 0 To ToolbarButtons.Count - 1
            If (Dock = DockStyle.Top OrElse Dock = DockStyle.Bottom OrElse Dock = DockStyle.None OrElse Dock = DockStyle.Fill) Then
               ToolbarButtons(i).Top = m_iButtonSpaceWidth
               ToolbarButtons(i).Left = iSideBarPosition
               iSideBarPosition += ToolbarButtons(i).Width + m_iButtonSpaceWidth
            Else
               ToolbarButtons(i).Top = iSideBarPosition
               ToolbarButtons(i).Left = m_iButtonSpaceWidth
               iSideBarPosition += ToolbarButtons(i).Height + m_iButtonSpaceWidth
            End If
         Next
         MyBase.OnPaint(e)
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try
   End Sub

   Private Sub ToolbarButtons_AllButtonsRemoved() Handles ToolbarButtons.AllButtonsRemoved
      Try
         ' Removes every child control of the panel, whether or not it is a toolbar button.
         Controls.Clear()
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try
   End Sub

   Private Sub ToolbarButtons_ButtonAdded(ByVal oButton As WinToolbarButton) Handles ToolbarButtons.ButtonAdded
      Try
         Controls.Add(oButton)
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try
   End Sub

   Private Sub ToolbarButtons_ButtonRemoved(ByVal oButton As WinToolbarButton) Handles ToolbarButtons.ButtonRemoved
      Try
         Controls.Remove(oButton)
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try
   End Sub

   ''' <summary>
   ''' Reorders the collection's arguments, index then button, into the toolbar event's button-first
   ''' order; derived toolbars can override it to step in before the event is raised.
   ''' </summary>
   Protected Overridable Sub OnButtonClick(ByVal iIndex As Int32, ByVal oButton As WinToolbarButton, ByVal ev As EventArgs) Handles ToolbarButtons.ButtonClick
      Try
         RaiseEvent ButtonClick(oButton, iIndex, ev)
      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try
   End Sub

   Public Overrides Sub ChangeColor()
      Try
         ' Reads the toolbar colour string from the user colour settings and converts it into the
         ' panel background.
         Me.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelToolBar)

      Catch ex As LogSavedException
         Throw ex
      Catch ex As Exception
         LogClient.SaveErrorInRemoteLogFile(ex)
         Throw New LogSavedException
      End Try

   End Sub
End Class
