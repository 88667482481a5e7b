' Stand-in for WinControls.ListView: ContainerListView (columns with headers), TreeListView (rows that are tree nodes,
' whose sub-items are controls put in the cells of the next columns), TreeListNode, ContainerColumnHeader and the Enums.
Imports System.Drawing
Imports System.Windows.Forms

Namespace WinControls.ListView.Enums

    Public Enum BorderStyleType
        None
        FixedSingle
        Fixed3D
    End Enum

    Public Enum CheckBoxStyle
        SmallCheckBox
        MediumCheckBox
        LargeCheckBox
    End Enum

End Namespace

Namespace WinControls.ListView

    Public Class ContainerColumnHeader
        Public Sub New(ByVal sText As String, ByVal iWidth As Integer, Optional ByVal iAlign As HorizontalAlignment = HorizontalAlignment.Left)
            Text = sText
            Width = iWidth
            TextAlign = iAlign
        End Sub
        Public Property Text() As String
        Public Property Width() As Integer
        Public Property TextAlign() As HorizontalAlignment
        Public Property Font() As Font = Control.DefaultFont
    End Class

    Public Class ContainerColumnHeaderCollection
        Inherits ObjectModel.Collection(Of ContainerColumnHeader)

        Public Overloads Function Add(ByVal sText As String, ByVal iWidth As Integer, Optional ByVal iAlign As HorizontalAlignment = HorizontalAlignment.Left) As ContainerColumnHeader
            Dim oColumn As New ContainerColumnHeader(sText, iWidth, iAlign)
            Add(oColumn)
            Return oColumn
        End Function
    End Class

    ''' <summary>A cell after the first column: a text, or a control shown in the cell.</summary>
    Public Class ContainerListViewSubItem
        Public Property Text() As String = ""
        Public Property Control() As Control
    End Class

    Public Class ContainerListViewSubItemCollection
        Inherits ObjectModel.Collection(Of ContainerListViewSubItem)

        Public Overloads Function Add(ByVal oControl As Control) As ContainerListViewSubItem
            Dim oSubItem As New ContainerListViewSubItem With {.Control = oControl}
            Add(oSubItem)
            Return oSubItem
        End Function

        Public Overloads Function Add(ByVal sText As String) As ContainerListViewSubItem
            Dim oSubItem As New ContainerListViewSubItem With {.Text = sText}
            Add(oSubItem)
            Return oSubItem
        End Function
    End Class

    ''' <summary>A list with column headers; rows are drawn by the derived view.</summary>
    Public Class ContainerListView
        Inherits ScrollableControl

        Public Enum GridLineSelections
            None
            Column
            Row
            Both
        End Enum

        Private m_iUpdating As Integer

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
            BackColor = SystemColors.Window
        End Sub

        Public ReadOnly Property Columns() As New ContainerColumnHeaderCollection
        ''' <summary>
        ''' CheckBoxes, CheckBoxSelection, CheckBoxStyle, GridLinesTree, DefaultFolderImages, the
        ''' image list and image indexes, RowSelectColor and VisualStyles are only stored in this
        ''' stub. Nothing here draws check boxes, images, tree lines, visual styles or a selected
        ''' row, as the library's control does.
        ''' </summary>
        Public Property CheckBoxes() As Boolean
        Public Property CheckBoxSelection() As ItemActivation
        Public Property CheckBoxStyle() As Enums.CheckBoxStyle
        Public Shadows Property BorderStyle() As Enums.BorderStyleType
        Public Property BorderVisible() As Boolean = True
        Public Property GridLines() As GridLineSelections
        Public Property GridLinesTree() As Boolean
        Public Property ColumnHeaderColor() As Color = SystemColors.Control
        Public Property ColumnHeaderTipoBoton() As Boolean
        Public Property DefaultFolderImages() As Boolean
        Public Property DefaultImageIndex() As Integer = -1
        Public Property DefaultSelectedImageIndex() As Integer = -1
        Public Property ImageList() As ImageList
        Public Property RowHeight() As Integer = 18
        Public Property RowSelectColor() As Color = SystemColors.Highlight
        Public Property VisualStyles() As Boolean

        Public Property Scrollable() As Boolean
            Get
                Return AutoScroll
            End Get
            Set(ByVal bValue As Boolean)
                AutoScroll = bValue
            End Set
        End Property

        Public Sub BeginUpdate()
            m_iUpdating += 1
        End Sub

        Public Sub EndUpdate()
            m_iUpdating = Math.Max(m_iUpdating - 1, 0)
            Refresh()
        End Sub

        Friend ReadOnly Property Updating() As Boolean
            Get
                Return m_iUpdating > 0
            End Get
        End Property

        ''' <summary>Left edge of a column, and its width.</summary>
        Protected Function ColumnBounds(ByVal iColumn As Integer) As Rectangle
            Dim iLeft As Integer = AutoScrollPosition.X
            For i As Integer = 0 To iColumn - 1
                iLeft += Columns(i).Width
            Next
            Return New Rectangle(iLeft, 0, If(iColumn < Columns.Count, Columns(iColumn).Width, 0), RowHeight)
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            For i As Integer = 0 To Columns.Count - 1
                Dim oCell As Rectangle = ColumnBounds(i)
                Using oBrush As New SolidBrush(ColumnHeaderColor)
                    e.Graphics.FillRectangle(oBrush, oCell)
                End Using
                If ColumnHeaderTipoBoton Then ControlPaint.DrawBorder3D(e.Graphics, oCell) Else e.Graphics.DrawRectangle(SystemPens.ControlDark, oCell)
                TextRenderer.DrawText(e.Graphics, Columns(i).Text, Font, oCell, ForeColor, TextFormatFlags.VerticalCenter Or AlignFlags(Columns(i).TextAlign))
            Next
            ' In this stub, BorderVisible or any BorderStyle but None gives the same one-pixel
            ' solid border. Fixed3D is not drawn three-dimensional here, unlike the library's
            ' control.
            If BorderVisible OrElse BorderStyle <> Enums.BorderStyleType.None Then
                ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
            End If
        End Sub

        Protected Shared Function AlignFlags(ByVal iAlign As HorizontalAlignment) As TextFormatFlags
            Select Case iAlign
                Case HorizontalAlignment.Center : Return TextFormatFlags.HorizontalCenter
                Case HorizontalAlignment.Right : Return TextFormatFlags.Right
                Case Else : Return TextFormatFlags.Left
            End Select
        End Function

    End Class

    ''' <summary>A node: its text in the first column, its sub-items in the next ones, its child nodes under it.</summary>
    Public Class TreeListNode

        Public Sub New()
            Nodes = New TreeListNodeCollection(Me, Nothing)
        End Sub

        Public Sub New(ByVal sText As String)
            Me.New()
            Text = sText
        End Sub

        Public Property Text() As String = ""
        Public Property Tag() As Object
        Public Property Font() As Font
        Public Property ForeColor() As Color = Color.Empty
        Public Property CheckBoxVisible() As Boolean = True
        Public Property Expanded() As Boolean
        Public ReadOnly Property Nodes() As TreeListNodeCollection
        Public ReadOnly Property SubItems() As New ContainerListViewSubItemCollection
        Public Property Parent() As TreeListNode
        Friend Property View() As TreeListView

        ''' <summary>The texts of the node and its parents, from the root, joined by "\".</summary>
        Public ReadOnly Property FullPath() As String
            Get
                Return If(Parent Is Nothing, Text, Parent.FullPath & "\" & Text)
            End Get
        End Property

        Public Sub ExpandAll()
            Expanded = True
            For Each oNode As TreeListNode In Nodes
                oNode.ExpandAll()
            Next
        End Sub

    End Class

    Public Class TreeListNodeCollection
        Inherits ObjectModel.Collection(Of TreeListNode)

        Private ReadOnly m_oParent As TreeListNode
        Private ReadOnly m_oView As TreeListView

        Friend Sub New(ByVal oParent As TreeListNode, ByVal oView As TreeListView)
            m_oParent = oParent
            m_oView = oView
        End Sub

        Public Overloads Function Add(ByVal sText As String) As TreeListNode
            Dim oNode As New TreeListNode(sText)
            Add(oNode)
            Return oNode
        End Function

        Protected Overrides Sub InsertItem(ByVal iIndex As Integer, ByVal oNode As TreeListNode)
            oNode.Parent = m_oParent
            MyBase.InsertItem(iIndex, oNode)
            Changed()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal iIndex As Integer)
            MyBase.RemoveItem(iIndex)
            Changed()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Changed()
        End Sub

        Private Sub Changed()
            Dim oView As TreeListView = If(m_oView, If(m_oParent Is Nothing, Nothing, m_oParent.View))
            If oView IsNot Nothing Then oView.Refresh()
        End Sub
    End Class

    ''' <summary>A tree whose rows have columns; the controls of the nodes' sub-items sit in the cells.</summary>
    Public Class TreeListView
        Inherits ContainerListView

        Private Const INDENT As Integer = 16

        Public Sub New()
            Nodes = New TreeListNodeCollection(Nothing, Me)
        End Sub

        Public ReadOnly Property Nodes() As TreeListNodeCollection
        Public Property ShowPlusMinus() As Boolean = True
        Public Property ShowRootLines() As Boolean = True

        ''' <summary>The node whose FullPath is the given one, or Nothing.</summary>
        Public Function GetItemAt(ByVal oFullPath As Object) As TreeListNode
            For Each oRow As KeyValuePair(Of TreeListNode, Integer) In AllNodes(Nodes, 0, False)
                If oRow.Key.FullPath = CStr(oFullPath) Then Return oRow.Key
            Next
            Return Nothing
        End Function

        Public Sub ExpandAll()
            For Each oNode As TreeListNode In Nodes
                oNode.ExpandAll()
            Next
            Refresh()
        End Sub

        ''' <summary>Places the controls of the rows shown, hides the others, and redraws.</summary>
        Public Overrides Sub Refresh()
            If Updating Then Return
            Dim oShown As New HashSet(Of Control)
            Dim iRow As Integer = 1
            For Each oRow As KeyValuePair(Of TreeListNode, Integer) In AllNodes(Nodes, 0, True)
                oRow.Key.View = Me
                For i As Integer = 0 To oRow.Key.SubItems.Count - 1
                    Dim oControl As Control = oRow.Key.SubItems(i).Control
                    If oControl Is Nothing Then Continue For
                    Dim oCell As Rectangle = ColumnBounds(i + 1)
                    oCell.Y = iRow * RowHeight + AutoScrollPosition.Y
                    oControl.SetBounds(oCell.X + 1, oCell.Y + 1, Math.Max(oCell.Width - 2, 0), RowHeight - 2)
                    If Not Controls.Contains(oControl) Then Controls.Add(oControl)
                    oControl.Visible = True
                    oShown.Add(oControl)
                Next
                iRow += 1
            Next
            For Each oControl As Control In Controls
                If Not oShown.Contains(oControl) Then oControl.Visible = False
            Next
            Dim iWidth As Integer = 0
            For Each oColumn As ContainerColumnHeader In Columns
                iWidth += oColumn.Width
            Next
            AutoScrollMinSize = New Size(iWidth, iRow * RowHeight)
            MyBase.Refresh()
        End Sub

        ''' <summary>The nodes in display order with their depth; with bOnlyShown, only those whose parents are expanded.</summary>
        Private Shared Iterator Function AllNodes(ByVal oNodes As TreeListNodeCollection, ByVal iLevel As Integer, ByVal bOnlyShown As Boolean) As IEnumerable(Of KeyValuePair(Of TreeListNode, Integer))
            For Each oNode As TreeListNode In oNodes
                Yield New KeyValuePair(Of TreeListNode, Integer)(oNode, iLevel)
                If oNode.Expanded OrElse Not bOnlyShown Then
                    For Each oChild As KeyValuePair(Of TreeListNode, Integer) In AllNodes(oNode.Nodes, iLevel + 1, bOnlyShown)
                        Yield oChild
                    Next
                End If
            Next
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim iRow As Integer = 1
            Dim oFirst As Rectangle = ColumnBounds(0)
            For Each oRow As KeyValuePair(Of TreeListNode, Integer) In AllNodes(Nodes, 0, True)
                Dim oNode As TreeListNode = oRow.Key
                Dim iIndent As Integer = (oRow.Value + If(ShowRootLines, 1, 0)) * INDENT
                Dim oCell As New Rectangle(oFirst.X + iIndent, iRow * RowHeight + AutoScrollPosition.Y, Math.Max(oFirst.Width - iIndent, 0), RowHeight)
                If ShowPlusMinus AndAlso oNode.Nodes.Count > 0 Then
                    TextRenderer.DrawText(e.Graphics, If(oNode.Expanded, "-", "+"), Font, New Rectangle(oCell.X - INDENT, oCell.Y, INDENT, RowHeight), ForeColor)
                End If
                TextRenderer.DrawText(e.Graphics, oNode.Text, If(oNode.Font, Font), oCell, If(oNode.ForeColor.IsEmpty, ForeColor, oNode.ForeColor), TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
                For i As Integer = 0 To oNode.SubItems.Count - 1
                    If oNode.SubItems(i).Control Is Nothing Then
                        Dim oSub As Rectangle = ColumnBounds(i + 1)
                        oSub.Y = oCell.Y
                        TextRenderer.DrawText(e.Graphics, oNode.SubItems(i).Text, Font, oSub, ForeColor, TextFormatFlags.VerticalCenter)
                    End If
                Next
                ' Only row lines are drawn in this stub, so GridLineSelections.Column adds
                ' nothing, unlike the library's control, which draws column lines too.
                If GridLines = GridLineSelections.Both OrElse GridLines = GridLineSelections.Row Then
                    e.Graphics.DrawLine(SystemPens.ControlLight, 0, oCell.Bottom - 1, Width, oCell.Bottom - 1)
                End If
                iRow += 1
            Next
        End Sub

        ''' <summary>A click left of a node's text opens or closes it.</summary>
        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            Dim iRow As Integer = (e.Y - AutoScrollPosition.Y) \ RowHeight - 1
            If iRow < 0 Then Return
            For Each oRow As KeyValuePair(Of TreeListNode, Integer) In AllNodes(Nodes, 0, True)
                If iRow = 0 Then
                    If oRow.Key.Nodes.Count > 0 AndAlso e.X - ColumnBounds(0).X < (oRow.Value + If(ShowRootLines, 1, 0)) * INDENT Then
                        oRow.Key.Expanded = Not oRow.Key.Expanded
                        Refresh()
                    End If
                    Return
                End If
                iRow -= 1
            Next
        End Sub

    End Class

End Namespace
