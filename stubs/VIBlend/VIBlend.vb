' Stand-in for VIBlend WinForms Controls: vNavPane (a pane of items, each a header over its own panel),
' vNavPaneItem, vCheckBox and the VIBLEND_THEME themes, on Windows Forms panels and check boxes.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace VIBlend.Utilities

    Public Enum VIBLEND_THEME
        OFFICEBLUE = 0
        OFFICESILVER = 1
        OFFICEBLACK = 2
        VISTABLUE = 3
        ORANGEFRESH = 4
    End Enum

End Namespace

Namespace VIBlend.WinForms.Controls

    Public Class vCheckBox
        Inherits CheckBox

        ''' <summary>
        ''' Stored only: the check box keeps the plain Windows Forms look whatever theme is set,
        ''' unlike VIBlend, where this property sets the control's theme.
        ''' </summary>
        Public Property VIBlendTheme() As Utilities.VIBLEND_THEME
    End Class

    ''' <summary>A pane of items stacked from the top; each item added goes under the ones before it.</summary>
    Public Class vNavPane
        Inherits Panel

        Public Sub New()
            Items = New ItemCollection(Me)
        End Sub

        Public ReadOnly Property Items() As ItemCollection
        Public Property VIBlendTheme() As Utilities.VIBLEND_THEME
        ''' <summary>
        ''' Stored only. In this stub an item never expands or collapses and always shows its
        ''' ItemPanel, unlike VIBlend's vNavPane, whose items expand and collapse.
        ''' </summary>
        Public Property IsExpandCollapseAnimationEnabled() As Boolean

        Public Class ItemCollection
            Inherits ObjectModel.Collection(Of vNavPaneItem)

            Private ReadOnly m_oPane As vNavPane

            Friend Sub New(ByVal oPane As vNavPane)
                m_oPane = oPane
            End Sub

            Protected Overrides Sub InsertItem(ByVal iIndex As Integer, ByVal oItem As vNavPaneItem)
                Dim iTop As Integer = 0
                For Each oBefore As vNavPaneItem In Me
                    iTop = Math.Max(iTop, oBefore.Bottom)
                Next
                MyBase.InsertItem(iIndex, oItem)
                oItem.SetBounds(0, iTop, m_oPane.ClientSize.Width, oItem.Height)
                oItem.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                If Not m_oPane.Controls.Contains(oItem) Then m_oPane.Controls.Add(oItem)
            End Sub
        End Class

    End Class

    ''' <summary>An item of a vNavPane: a header with its text, and under it ItemPanel, which holds the item's controls.</summary>
    Public Class vNavPaneItem
        Inherits Panel

        Private m_iHeaderHeight As Integer = 25
        Private m_bHighlighted As Boolean

        Public Sub New()
            ItemPanel = New Panel
            ItemPanel.Location = New Point(0, m_iHeaderHeight)
            Controls.Add(ItemPanel)
            SetStyle(ControlStyles.ResizeRedraw, True)
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property ItemPanel() As Panel

        Public Property HeaderText() As String = ""
        Public Property TooltipText() As String = ""
        Public Property HeaderImageAlignment() As ContentAlignment = ContentAlignment.MiddleLeft
        Public Property UseThemeBackground() As Boolean = True
        Public Property UseThemeTextColor() As Boolean = True
        Public Property BackgroundBrush() As Brush
        Public Property BackgroundBorder() As Color = Color.Gray
        Public Property DisabledBackgroundBorder() As Color = Color.Gray
        Public Property DisabledTextColor() As Color = SystemColors.GrayText
        Public Property HighlightBackgroundBrush() As Brush
        Public Property HighlightBackgroundBorder() As Color = Color.Gray
        Public Property HighlightTextColor() As Color = SystemColors.ControlText
        Public Property SelectedBackgroundBrush() As Brush
        Public Property SelectedBackgroundBorder() As Color = Color.Gray
        Public Property SelectedTextColor() As Color = SystemColors.ControlText
        Public Property TextColor() As Color = SystemColors.ControlText

        ''' <summary>Height of the header; ItemPanel starts under it.</summary>
        Public Property HeaderHeight() As Integer
            Get
                Return m_iHeaderHeight
            End Get
            Set(ByVal iValue As Integer)
                m_iHeaderHeight = iValue
                ItemPanel.Top = iValue
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
            m_bHighlighted = True
            Invalidate()
            MyBase.OnMouseEnter(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            m_bHighlighted = False
            Invalidate()
            MyBase.OnMouseLeave(e)
        End Sub

        ''' <summary>Draws the header: its background, border and text, in the highlight or normal colours.</summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim oHeader As New Rectangle(0, 0, Width - 1, m_iHeaderHeight - 1)
            Dim oBrush As Brush = If(UseThemeBackground, Nothing, If(m_bHighlighted, HighlightBackgroundBrush, BackgroundBrush))
            If oBrush IsNot Nothing Then
                e.Graphics.FillRectangle(oBrush, oHeader)
            Else
                e.Graphics.FillRectangle(SystemBrushes.ControlLight, oHeader)
            End If
            Dim oBorder As Color = If(Not Enabled, DisabledBackgroundBorder, If(m_bHighlighted, HighlightBackgroundBorder, BackgroundBorder))
            Using oPen As New Pen(oBorder)
                e.Graphics.DrawRectangle(oPen, oHeader)
            End Using
            Dim oText As Color = If(Not Enabled, DisabledTextColor, If(UseThemeTextColor, ForeColor, If(m_bHighlighted, HighlightTextColor, TextColor)))
            TextRenderer.DrawText(e.Graphics, If(HeaderText <> "", HeaderText, Text), Font, Rectangle.Inflate(oHeader, -4, 0), oText, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
        End Sub

    End Class

End Namespace
