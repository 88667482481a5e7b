''' <summary>
''' List box of the forms. With CheckedList set each item is drawn with a check box that shows
''' whether it is selected; in View mode the list can no longer be changed.
''' </summary>
Public Class WinListBox
    Inherits ListBox
    Implements IToolTipable
    Implements IMultiModeDisplayable

    Private m_sKeyForTooltip As String
    Private m_bCheckedList As Boolean

    Public Property ResourceKeyForTooltip() As String Implements IToolTipable.ResourceKeyForTooltip
        Get
            Return m_sKeyForTooltip
        End Get
        Set(ByVal sKey As String)
            m_sKeyForTooltip = sKey
        End Set
    End Property

    Public Property CheckedList() As Boolean
        Get
            Return m_bCheckedList
        End Get
        Set(ByVal value As Boolean)
            m_bCheckedList = value
            ' OnDrawItem runs only in an owner-draw mode, so the check boxes appear only while
            ' CheckedList is True. Invalidate repaints the items at once in the new mode.
            DrawMode = If(value, System.Windows.Forms.DrawMode.OwnerDrawFixed, System.Windows.Forms.DrawMode.Normal)
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Raised when the selected item changes.
    ''' </summary>
    Public Event SelectionChanged As EventHandler

    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
        MyBase.OnSelectedIndexChanged(e)
        ' Raised after the base call, so SelectedIndexChanged subscribers run before
        ' SelectionChanged subscribers.
        RaiseEvent SelectionChanged(Me, e)
    End Sub

    Public Sub AddItem(ByVal oItem As Object)
        Items.Add(oItem)
    End Sub

    Public Sub ChangeDisplayMode(ByVal iMode As DisplayModes) Implements IMultiModeDisplayable.ChangeDisplayMode
        Try
            ' Only View disables the list; every other mode enables it again.
            Enabled = (iMode <> DisplayModes.View)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, iMode)
            Throw New LogSavedException
        End Try
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        MyBase.OnDrawItem(e)
        ' Draw requests can arrive with index -1, for example for an empty list, and there is no
        ' item to paint then.
        If e.Index < 0 OrElse e.Index >= Items.Count Then Return
        e.DrawBackground()
        ' The box is 2 pixels shorter than the row, but never larger than 13: a 16-pixel row gives
        ' 13, and a 10-pixel row gives 8.
        Dim iBox As Integer = Math.Min(e.Bounds.Height - 2, 13)
        ' Vertically centred with integer division: a row of 16 with a box of 13 puts the box 1
        ' pixel below the row's top.
        Dim oBox As New Rectangle(e.Bounds.Left + 2, e.Bounds.Top + (e.Bounds.Height - iBox) \ 2, iBox, iBox)
        ' The check mark follows selection, not a separate checked state.
        ControlPaint.DrawCheckBox(e.Graphics, oBox, If(GetSelected(e.Index), ButtonState.Checked, ButtonState.Normal))
        ' The text starts 4 pixels right of the box. With Bounds.Left 0 and a box of 13, the box
        ' ends at 15, so the text starts at 19 and is 19 narrower than the row.
        Dim oTextBounds As New Rectangle(oBox.Right + 4, e.Bounds.Top, e.Bounds.Width - oBox.Right - 4, e.Bounds.Height)
        TextRenderer.DrawText(e.Graphics, GetItemText(Items(e.Index)), e.Font, oTextBounds, e.ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
    End Sub

End Class
