' A fixed-width, collapsible menu panel: a header with a title label and an arrow button sits
' above a vertical stack of clickable items, framed by one-pixel borders. Items are created by
' AddMenuItem and kept in an ArrayList in display order. RelocateItems positions them by absolute
' location and recomputes the panel height from the item count. Clicking the header, its label or
' the arrow runs ExpandOrCollapse, which flips m_bCollapsed, swaps the arrow images and raises
' Expand or Collapse, but leaves the height to listeners. Every member uses the same error
' pattern: a LogSavedException passes through unchanged, and any other exception goes to the
' remote log and is replaced by a new LogSavedException.
Option Explicit On
Option Strict On
Option Infer Off

Imports Generic
Imports Generic.Log
Imports System.Collections
Imports System.Windows
Imports System.Drawing
Imports Gui

Public Class WinXPContextMenu
    Inherits WinPanel

    ''' <summary>
    ''' Width is reapplied on every resize, so it cannot be changed from outside. Item width derives
    ''' from it: 175 - 6 = 169.
    ''' </summary>
    Const FIXED_MENU_WIDTH As Integer = 175
    ''' <summary>
    ''' Header height, and also the whole panel height right after construction, before any item
    ''' exists.
    ''' </summary>
    Const PANEL_TOP_HEIGHT As Integer = 23

    ''' <summary>
    ''' Translated header text, filled only by ChangeLanguage when a resource key is set.
    ''' </summary>
    Private m_sGroupText As String
    Private m_sResourceKeyForGroupText As String
    ''' <summary>
    ''' Items in display order. Item i is placed at y = 27 + 18·i by RelocateItems, and the indexer
    ''' and both removal methods address this same order.
    ''' </summary>
    Private m_oArrayListItems As ArrayList

#Region " Controles "

    Private WithEvents m_panelTop As WinPanel
    Private WithEvents m_panelLeft As WinPanel
    Private WithEvents m_panelRight As WinPanel
    Private WithEvents m_panelBottom As WinPanel
    Private WithEvents m_labelTopPanel As Label
    Private WithEvents m_imageButtonExpandCollapse As WinImageButton
    Private WithEvents m_panelTopLine As WinPanel

#End Region

    ''' <summary>
    ''' True while collapsed. Only ExpandOrCollapse flips it, and the hover handlers read it to
    ''' choose which arrow image to show.
    ''' </summary>
    Private m_bCollapsed As Boolean
    ''' <summary>
    ''' Header plus bottom border, 23 + 1 = 24 pixels, recomputed on creation and on every add or
    ''' remove.
    ''' </summary>
    Friend iCollapsedHeight As Integer
    ''' <summary>
    ''' Height with all items showing, recorded on creation and after each add or remove. For two
    ''' items it is 1 + 23 + 36 + 4 = 64.
    ''' </summary>
    Friend iExpandedHeight As Integer

#Region " Events "

    ''' <summary>
    ''' Collapse and Expand are raised after the flag and the arrow keys have changed. This class
    ''' does not resize itself in response to them.
    ''' </summary>
    Public Event Collapse(ByVal sender As Object)
    Public Event Expand(ByVal sender As Object)
    ''' <summary>
    ''' Raised after each add or remove, including when RemoveMenuItem is given an item that is not
    ''' in the list.
    ''' </summary>
    Public Event ItemCountChanged()
    Public Event SelectionChanged(ByVal sender As Object)
    ''' <summary>
    ''' Raised by RelocateItems only when the computed height differs from the current one. That
    ''' happens after a removal but not after an add, because AddMenuItem sets the height before
    ''' relocating.
    ''' </summary>
    Friend Event NeedRelocation()

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()

        Try

            Me.SetStyle(ControlStyles.DoubleBuffer, True)

            m_oArrayListItems = New ArrayList
            InitComponents()
            ' Set after InitComponents, which installs the collapse arrow keys, so a new menu
            ' starts expanded.
            m_bCollapsed = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region " Properties "

    Private m_AllowChangeColor As Boolean
    Property AllowChangeColor() As Boolean
        Get
            Try
                Return m_AllowChangeColor
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal bValue As Boolean)

            Try
                m_AllowChangeColor = bValue
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, CStr(bValue))
                Throw New LogSavedException
            End Try

        End Set
    End Property

#End Region

#Region " Public methods "

    ''' <summary>
    ''' Recolours direct children that implement IColorChanged, which includes added items if their
    ''' type does, then resets the panel background and the four one-pixel borders from the user
    ''' colour settings.
    ''' </summary>
    Public Overrides Sub ChangeColor()

        Try

            For Each c As Control In Me.Controls
                If TypeOf c Is IColorChanged Then
                    ' A child that is disposed but still in the collection is skipped rather than
                    ' called.
                    If Not c.IsDisposed Then
                        CType(c, IColorChanged).ChangeColor()
                    End If
                Else

                End If
            Next

            Me.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualFondo)
            m_panelBottom.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualBordes)
            m_panelLeft.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualBordes)
            m_panelRight.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualBordes)
            m_panelTopLine.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualBordes)

            ' Refresh repaints at once, so the new colours show without waiting for the next
            ' paint.
            Me.Refresh()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Indexes the item list, not Controls. An index outside 0 to ItemCount - 1 is logged and
    ''' surfaces as LogSavedException.
    ''' </summary>
    Default Public ReadOnly Property [Item](ByVal iIndex As Integer) As WinXPContextMenuItem
        Get
            Try
                Return CType(m_oArrayListItems.Item(iIndex), WinXPContextMenuItem)
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Counts only items added through AddMenuItem, not the header and border panels that also live
    ''' in Controls.
    ''' </summary>
    Public ReadOnly Property ItemCount() As Integer
        Get
            Try
                Return m_oArrayListItems.Count
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
    End Property

#End Region

#Region " Private methods "

    ''' <summary>
    ''' Builds the header and borders. Runs once from the constructor before any item exists, so the
    ''' panel starts at 175 by 23.
    ''' </summary>
    Private Sub InitComponents()
        Me.Width = FIXED_MENU_WIDTH
        Me.Height = PANEL_TOP_HEIGHT

        Me.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualFondo)

        m_panelTop = New WinPanel
        m_panelLeft = New WinPanel
        m_panelRight = New WinPanel
        m_panelBottom = New WinPanel
        m_panelTopLine = New WinPanel
        m_labelTopPanel = New Label
        m_imageButtonExpandCollapse = New WinImageButton

        Try

            ' The label is a child of the header, not of the menu, so its clicks and mouse moves
            ' are handled separately below.
            m_panelTop.Controls.Add(m_labelTopPanel)

            ' Docked controls are laid out from the last added to the first. The one-pixel top
            ' line therefore takes the very top edge, then come the bottom and side borders, and
            ' the header docks last inside them. Reordering these Add calls moves the borders.
            Me.Controls.Add(m_panelTop)
            Me.Controls.Add(m_panelLeft)
            Me.Controls.Add(m_panelRight)
            Me.Controls.Add(m_panelBottom)
            Me.Controls.Add(m_panelTopLine)

            m_panelTop.Height = PANEL_TOP_HEIGHT
            m_panelTop.Dock = DockStyle.Top
            m_panelTop.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualBordes)
            m_panelTop.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("ImageGradientBackground"), Bitmap)
            m_panelTop.Cursor = Cursors.Hand

            m_imageButtonExpandCollapse.ResourceKeyForImage = "ImageCollapseArrow"
            m_imageButtonExpandCollapse.ResourceKeyForImageDown = "ImageCollapseArrowOver"
            m_imageButtonExpandCollapse.ResourceKeyForImageOver = "ImageCollapseArrowOver"
            m_imageButtonExpandCollapse.Name = "m_imageButtonExpandCollapse"
            m_imageButtonExpandCollapse.Cursor = Cursors.Hand
            ' A 16 by 16 button placed 3 pixels from the header top leaves 4 pixels below it in
            ' the 23-pixel header.
            m_imageButtonExpandCollapse.Width = 16
            m_imageButtonExpandCollapse.Height = 16
            m_imageButtonExpandCollapse.Top = 3
            ' Placed 3 pixels from the header's right edge, using the header's width at this
            ' moment. The right anchor keeps that margin when docking later resizes the header.
            m_imageButtonExpandCollapse.Left = m_panelTop.Width - 3 - m_imageButtonExpandCollapse.Width
            m_imageButtonExpandCollapse.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            m_panelTop.Controls.Add(m_imageButtonExpandCollapse)

            m_labelTopPanel.Font = New Font("tahoma", 9, FontStyle.Bold)
            m_labelTopPanel.ForeColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
            m_labelTopPanel.TextAlign = ContentAlignment.MiddleLeft
            m_labelTopPanel.Dock = DockStyle.Left
            ' The label takes the header width less the button and its 3-pixel margins on both
            ' sides (16 + 6).
            m_labelTopPanel.Width = m_panelTop.Width - m_imageButtonExpandCollapse.Width - 6
            m_labelTopPanel.BackColor = Color.Transparent
            m_labelTopPanel.Cursor = Cursors.Hand

            ' Each border is a one-pixel docked panel in the border colour, which ChangeColor
            ' reapplies.
            m_panelBottom.Height = 1
            m_panelBottom.Dock = DockStyle.Bottom
            m_panelBottom.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualBordes)

            m_panelLeft.Width = 1
            m_panelLeft.Dock = DockStyle.Left
            m_panelLeft.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualBordes)

            m_panelRight.Width = 1
            m_panelRight.Dock = DockStyle.Right
            m_panelRight.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualBordes)

            m_panelTopLine.Height = 1
            m_panelTopLine.Dock = DockStyle.Top
            m_panelTopLine.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualBordes)


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region " Public properties & methods "

    ''' <summary>
    ''' Stores the key only. The header text changes on the next ChangeLanguage call.
    ''' </summary>
    Public Property ResourceKeyForText() As String
        Get
            Try
                Return m_sResourceKeyForGroupText
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal value As String)
            Try
                m_sResourceKeyForGroupText = value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The base call runs first. The header text is replaced only when a non-empty key is set;
    ''' otherwise the label keeps the control name from OnCreateControl.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        MyBase.ChangeLanguage(oMultiLanguage)

        Try
            If m_sResourceKeyForGroupText IsNot Nothing AndAlso m_sResourceKeyForGroupText <> "" Then
                m_sGroupText = Generic.Resources.ResourcesPool.GetString(m_sResourceKeyForGroupText)
                Me.m_labelTopPanel.Text = m_sGroupText
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub

    ''' <summary>
    ''' Runs when the control is created. It shows the control name as a placeholder title and
    ''' records both heights from the current size. If ChangeLanguage ran before this, its text is
    ''' overwritten with the name, so the language must be applied after creation.
    ''' </summary>
    Protected Overrides Sub OnCreateControl()
        Try
            Me.m_labelTopPanel.Text = Me.Name
            iExpandedHeight = Me.Height
            iCollapsedHeight = Me.m_panelTop.Height + Me.m_panelBottom.Height
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same as the two-argument overload, then sets the item's enabled link colour. A failure
    ''' inside the inner call arrives already logged and is rethrown unchanged, so it is not logged
    ''' twice.
    ''' </summary>
    Public Overloads Function AddMenuItem(ByVal sResourceKeyForText As String, _
                                          ByVal oClickHandler As EventHandler, _
                                          ByVal oEnabledLinkColor As Color) As WinXPContextMenuItem
        Dim oMenuItem As WinXPContextMenuItem
        Try
            oMenuItem = AddMenuItem(sResourceKeyForText, oClickHandler)
            oMenuItem.EnabledLinkColor = oEnabledLinkColor
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return oMenuItem
    End Function

    ''' <summary>
    ''' Creates, sizes, translates and wires one item, appends it to the list, grows the panel by 18
    ''' pixels and repositions every item.
    ''' </summary>
    Public Overloads Function AddMenuItem(ByVal sResourceKeyForText As String, _
                                          ByVal oClickHandler As EventHandler) As WinXPContextMenuItem

        Dim oMenuItem As WinXPContextMenuItem

        Try
            oMenuItem = New WinXPContextMenuItem
            ' Items are not docked, so RelocateItems places them by absolute Location.
            Me.Controls.Add(oMenuItem)
            oMenuItem.Height = 16
            ' 175 - (1 + 1 + 4) = 169 pixels. Together with the x of 3 set by RelocateItems, this
            ' leaves 2 pixels between the item and each side border.
            oMenuItem.Width = Me.Width - (m_panelLeft.Width + m_panelRight.Width + 4)
            ' Two items added with the same key get the same Name.
            oMenuItem.Name = "WinXPContextMenuItem" + sResourceKeyForText
            oMenuItem.ResourceKeyForText = sResourceKeyForText
            ' Translates the item text at once with the shared resource manager, after the key has
            ' been set.
            oMenuItem.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
            oMenuItem.Cursor = Cursors.Hand
            oMenuItem.Visible = True
            AddHandler oMenuItem.Click, oClickHandler

            ' An item can ask for the whole list to be repositioned through its own NeedRelocation
            ' event.
            AddHandler oMenuItem.NeedRelocation, AddressOf RelocateItems

            m_oArrayListItems.Add(oMenuItem)
            ' Height = border + header + 18 per item + 4; with three items that is 1 + 23 + 54 + 4
            ' = 82. Because the height is set here, the RelocateItems call below finds no change
            ' and raises no NeedRelocation.
            Me.Height = m_panelBottom.Height + m_panelTop.Height + (Me.m_oArrayListItems.Count * 18) + 4
            Me.iExpandedHeight = Me.Height
            Me.iCollapsedHeight = Me.m_panelTop.Height + Me.m_panelBottom.Height
            RelocateItems()
            RaiseEvent ItemCountChanged()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return oMenuItem
    End Function

    ''' <summary>
    ''' The item is read before RemoveAt so it can still be disposed. An invalid index throws on the
    ''' read, which leaves the list and the controls untouched.
    ''' </summary>
    Public Sub RemoveMenuItemAt(ByVal iIndex As Integer)

        Dim oMenuItem As WinXPContextMenuItem
        Try

            oMenuItem = CType(m_oArrayListItems.Item(iIndex), WinXPContextMenuItem)
            m_oArrayListItems.RemoveAt(iIndex)
            ' The item is disposed here and must not be reused. RemoveMenuItem, by contrast,
            ' leaves disposal to the caller.
            oMenuItem.Dispose()
            iCollapsedHeight = Me.m_panelTop.Height + Me.m_panelBottom.Height
            iExpandedHeight = Me.Height
            Me.Controls.Remove(oMenuItem)
            RelocateItems()
            RaiseEvent ItemCountChanged()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Removes by reference. An item not in the list leaves the list unchanged, since
    ''' ArrayList.Remove ignores it, but relocation and ItemCountChanged still happen. The item is
    ''' not disposed.
    ''' </summary>
    Public Sub RemoveMenuItem(ByVal oMenuItem As WinXPContextMenuItem)

        Try
            m_oArrayListItems.Remove(oMenuItem)
            iCollapsedHeight = Me.m_panelTop.Height + Me.m_panelBottom.Height
            iExpandedHeight = Me.Height
            Me.Controls.Remove(oMenuItem)
            RelocateItems()
            RaiseEvent ItemCountChanged()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Any width change is undone here. Setting the same width again raises no further resize, so
    ''' this does not recurse.
    ''' </summary>
    Private Sub WinXPContextMenu_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            Me.Width = FIXED_MENU_WIDTH
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' The arrow, the header panel and the title label all toggle the menu through the same
    ''' ExpandOrCollapse call.
    ''' </summary>
    Private Sub m_imageButtonExpandCollapse_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles m_imageButtonExpandCollapse.Click

        Try
            ExpandOrCollapse()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub m_panelTop_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles m_panelTop.Click

        Try
            ExpandOrCollapse()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub m_labelTopPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles m_labelTopPanel.Click

        Try
            ExpandOrCollapse()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' The setter pre-inverts the flag and then toggles it, so the flag always ends equal to the
    ''' value and the matching event fires even when the state does not change. For example, setting
    ''' True while collapsed goes True, then False, then True, and raises Collapse again.
    ''' </summary>
    Public Property IsCollapsed() As Boolean
        Get
            Try
                Return m_bCollapsed
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal bValue As Boolean)
            Try
                m_bCollapsed = Not bValue
                ExpandOrCollapse()
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

#End Region

#Region " Collapse "

    ''' <summary>
    ''' Toggles the state and points all three arrow image keys at the opposite arrow. It then calls
    ''' the button's ChangeLanguage with the shared manager, the same call AddMenuItem makes after
    ''' setting item keys. Height is not changed here; Expand and Collapse handlers can apply
    ''' iExpandedHeight or iCollapsedHeight.
    ''' </summary>
    Private Sub ExpandOrCollapse()

        Try
            If m_bCollapsed Then
                m_bCollapsed = False
                m_imageButtonExpandCollapse.ResourceKeyForImage = "ImageCollapseArrow"
                m_imageButtonExpandCollapse.ResourceKeyForImageDown = "ImageCollapseArrowOver"
                m_imageButtonExpandCollapse.ResourceKeyForImageOver = "ImageCollapseArrowOver"
                m_imageButtonExpandCollapse.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)

                RaiseEvent Expand(Me)
            Else
                m_bCollapsed = True
                m_imageButtonExpandCollapse.ResourceKeyForImage = "ImageExpandArrow"
                m_imageButtonExpandCollapse.ResourceKeyForImageDown = "ImageExpandArrowOver"
                m_imageButtonExpandCollapse.ResourceKeyForImageOver = "ImageExpandArrowOver"
                m_imageButtonExpandCollapse.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)

                RaiseEvent Collapse(Me)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region " Relocation "

    Private Sub RelocateItems()

        Try

            Dim oItem As WinXPContextMenuItem
            Dim iPosY As Integer
            Dim iNewHeight As Integer

            ' Layout is suspended while items move and resumed without forcing a layout pass,
            ' since items are positioned absolutely.
            Me.SuspendLayout()

            iPosY = 0

            For iInd As Integer = 0 To m_oArrayListItems.Count - 1

                oItem = CType(m_oArrayListItems.Item(iInd), WinXPContextMenuItem)
                ' x = 1 + 2 = 3, and y = 23 + i·18 + 4. The first item sits at 27 and the third at
                ' 63, with 2-pixel gaps between 16-pixel items.
                oItem.Location = New Point(Me.m_panelLeft.Width + 2, (Me.m_panelTop.Height + iPosY * (oItem.Height + 2)) + 4)
                iPosY += 1

            Next

            ' This must match the height formula in AddMenuItem. The 18-pixel pitch equals the
            ' 16-pixel item height plus the 2-pixel gap, so changing the item height breaks this.
            ' With no items iPosY is 0, and the header and borders keep their height.
            iNewHeight = Me.m_panelBottom.Height + Me.m_panelTop.Height + (iPosY * 18) + 4

            ' Only an actual change resizes the panel and raises NeedRelocation, so an unchanged
            ' height produces no event.
            If iNewHeight <> Me.Height Then
                Me.Height = iNewHeight
                RaiseEvent NeedRelocation()
            End If

            Me.ResumeLayout(False)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region " Mouse Enter / Mouse Leave "

    ''' <summary>
    ''' Wired to MouseMove, so it runs on every move over the header and keeps the hover arrow
    ''' shown. The arrow shown is the expand arrow while collapsed and the collapse arrow while
    ''' expanded.
    ''' </summary>
    Private Sub m_panelTop_Enter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles m_panelTop.MouseMove
        Try

            If Me.m_bCollapsed Then
                ChangeArrowImage("ImageExpandArrowOver")
            Else
                ChangeArrowImage("ImageCollapseArrowOver")
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same as above for the label, which covers all of the header except the button area and so
    ''' receives the moves that the header panel does not.
    ''' </summary>
    Private Sub m_labelTopPanel_Enter(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles m_labelTopPanel.MouseMove
        Try

            If Me.m_bCollapsed Then
                ChangeArrowImage("ImageExpandArrowOver")
            Else
                ChangeArrowImage("ImageCollapseArrowOver")
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Leaving the label restores the plain arrow. Moving from the label onto the header panel
    ''' raises a MouseMove there, which brings the hover image back.
    ''' </summary>
    Private Sub m_labelTopPanel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles m_labelTopPanel.MouseLeave
        Try

            If Me.m_bCollapsed Then
                ChangeArrowImage("ImageExpandArrow")
            Else
                ChangeArrowImage("ImageCollapseArrow")
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub m_panelTop_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles m_panelTop.MouseLeave

        Try

            If Me.m_bCollapsed Then
                ChangeArrowImage("ImageExpandArrow")
            Else
                ChangeArrowImage("ImageCollapseArrow")
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Sets the button's Image directly and leaves its resource keys alone. The next
    ''' ExpandOrCollapse, or a ChangeLanguage call on the button, can therefore replace this image.
    ''' </summary>
    Private Sub ChangeArrowImage(ByVal sKey As String)

        Try
            Me.m_imageButtonExpandCollapse.Image = CType(Generic.Resources.ResourcesPool.GetBitmap(sKey), Bitmap)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
#End Region

End Class
