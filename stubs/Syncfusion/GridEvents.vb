' Stand-in for Syncfusion's controls (Syncfusion.Windows.Forms.Grid): the grid's option enums and the event
' argument classes and handlers the callers use.
Imports System.ComponentModel

Namespace Syncfusion.Windows.Forms.Grid

    <Flags()> _
    Public Enum GridSortBehavior
        None = 0
        SingleClick = 1
        DoubleClick = 2
        OneClick = 1
        NoMultisortAndHideSortIcon = 4
        SortMultipleColumns = 8
    End Enum

    Public Enum GridShowCurrentCellBorder
        HideAlways = 0
        AlwaysVisible = 1
        WhenGridActive = 2
        GrayWhenLostFocus = 3
        HideWhenLostFocus = 4
        HideFocus = 5
        HideSelect = 6
        HideSelection = 7
        GrayDotted_Border = 8
        VisibleAlways = 9
        SolidAndLightBorder_OnlyInCellEditing = 10
        HideFloodFill = 11
        HideColHeader = 12
        SolidAndHollow = 13
        HideWhenNotActive = 14
        HideFloodEnterMode = 15
        GridSkinStyle = 16
        GhostedSolid = 17
        GreaterSize = 18
        [Default] = 19
    End Enum

    <Flags()> _
    Public Enum GridSelectionFlags
        None = 0
        Row = 1
        Column = 2
        Table = 4
        Cell = 8
        Multiple = 16
        Shift = 32
        Keyboard = 64
        AlphaBlend = 128
        MixRangeType = 256
        [Protected] = 512
        [Alt] = 1024
        Any = 1 Or 2 Or 4 Or 8 Or 16 Or 32 Or 64 Or 256
    End Enum

    <Flags()> _
    Public Enum GridControllerOptions
        None = 0
        ClickCells = 1
        DragSelectRowOrColumn = 2
        OleDataSource = 4
        OleDropTarget = 8
        ResizeCells = 16
        SelectCells = 32
        DragColumnHeader = 64
        ExcelLikeSelection = 128
        All = 1 Or 2 Or 4 Or 8 Or 16 Or 32 Or 64
        Excel = All Or 128
    End Enum

    <Flags()> _
    Public Enum GridScrollbarMode
        Disabled = 0
        Enabled = 1
        Automatic = 2
        [Shared] = 4
        DetectIfShared = 8
    End Enum

    Public Enum GridCellActivateAction
        None = 0
        SetCurrent = 1
        ClickOnCell = 2
        DblClickOnCell = 3
        PositionCaret = 4
        SelectAll = 5
    End Enum

    Public Enum GridResizeCellsBehavior
        None = 0
        ResizeSingle = 1
        ResizeAll = 2
    End Enum

    <Flags()> _
    Public Enum GridSetCurrentCellOptions
        None = 0
        SetFocus = 1
        ScrollInView = 2
        BeginEndUpdate = 4
    End Enum

    Public Class GridCellEventArgs
        Inherits EventArgs

        Private m_iRow As Integer
        Private m_iCol As Integer

        Public Sub New(ByVal rowIndex As Integer, ByVal colIndex As Integer)
            m_iRow = rowIndex
            m_iCol = colIndex
        End Sub

        Public ReadOnly Property RowIndex() As Integer
            Get
                Return m_iRow
            End Get
        End Property

        Public ReadOnly Property ColIndex() As Integer
            Get
                Return m_iCol
            End Get
        End Property
    End Class

    Public Delegate Sub GridCellEventHandler(ByVal sender As Object, ByVal e As GridCellEventArgs)

    Public Class GridCellCancelEventArgs
        Inherits CancelEventArgs

        Private m_iRow As Integer
        Private m_iCol As Integer

        Public Sub New(ByVal rowIndex As Integer, ByVal colIndex As Integer)
            m_iRow = rowIndex
            m_iCol = colIndex
        End Sub

        Public ReadOnly Property RowIndex() As Integer
            Get
                Return m_iRow
            End Get
        End Property

        Public ReadOnly Property ColIndex() As Integer
            Get
                Return m_iCol
            End Get
        End Property
    End Class

    Public Class GridCellClickEventArgs
        Inherits GridCellCancelEventArgs

        Private m_oMouse As MouseEventArgs

        Public Sub New(ByVal rowIndex As Integer, ByVal colIndex As Integer, ByVal e As MouseEventArgs)
            MyBase.New(rowIndex, colIndex)
            m_oMouse = e
        End Sub

        Public ReadOnly Property MouseEventArgs() As MouseEventArgs
            Get
                Return m_oMouse
            End Get
        End Property
    End Class

    Public Delegate Sub GridCellClickEventHandler(ByVal sender As Object, ByVal e As GridCellClickEventArgs)

    Public Class GridCellMouseEventArgs
        Inherits GridCellCancelEventArgs

        Private m_oMouse As MouseEventArgs

        Public Sub New(ByVal rowIndex As Integer, ByVal colIndex As Integer, ByVal e As MouseEventArgs)
            MyBase.New(rowIndex, colIndex)
            m_oMouse = e
        End Sub

        Public ReadOnly Property MouseEventArgs() As MouseEventArgs
            Get
                Return m_oMouse
            End Get
        End Property
    End Class

    Public Delegate Sub GridCellMouseEventHandler(ByVal sender As Object, ByVal e As GridCellMouseEventArgs)

    ''' <summary>Style of a cell about to be drawn; handlers change it for this drawing only.</summary>
    Public Class GridPrepareViewStyleInfoEventArgs
        Inherits GridCellCancelEventArgs

        Private m_oStyle As GridStyleInfo

        Public Sub New(ByVal rowIndex As Integer, ByVal colIndex As Integer, ByVal style As GridStyleInfo)
            MyBase.New(rowIndex, colIndex)
            m_oStyle = style
        End Sub

        Public ReadOnly Property Style() As GridStyleInfo
            Get
                Return m_oStyle
            End Get
        End Property
    End Class

    Public Delegate Sub GridPrepareViewStyleInfoEventHandler(ByVal sender As Object, ByVal e As GridPrepareViewStyleInfoEventArgs)

    ''' <summary>Style of a cell being fetched from the model; handlers fill in values.</summary>
    Public Class GridQueryCellInfoEventArgs
        Inherits EventArgs

        Private m_iRow As Integer
        Private m_iCol As Integer
        Private m_oStyle As GridStyleInfo
        Private m_bHandled As Boolean

        Public Sub New(ByVal rowIndex As Integer, ByVal colIndex As Integer, ByVal style As GridStyleInfo)
            m_iRow = rowIndex
            m_iCol = colIndex
            m_oStyle = style
        End Sub

        Public ReadOnly Property RowIndex() As Integer
            Get
                Return m_iRow
            End Get
        End Property

        Public ReadOnly Property ColIndex() As Integer
            Get
                Return m_iCol
            End Get
        End Property

        Public ReadOnly Property Style() As GridStyleInfo
            Get
                Return m_oStyle
            End Get
        End Property

        Public Property Handled() As Boolean
            Get
                Return m_bHandled
            End Get
            Set(ByVal value As Boolean)
                m_bHandled = value
            End Set
        End Property
    End Class

    Public Delegate Sub GridQueryCellInfoEventHandler(ByVal sender As Object, ByVal e As GridQueryCellInfoEventArgs)

    Public Class GridRowEventArgs
        Inherits CancelEventArgs

        Private m_iRow As Integer

        Public Sub New(ByVal rowIndex As Integer)
            m_iRow = rowIndex
        End Sub

        Public ReadOnly Property RowIndex() As Integer
            Get
                Return m_iRow
            End Get
        End Property
    End Class

    Public Delegate Sub GridRowEventHandler(ByVal sender As Object, ByVal e As GridRowEventArgs)

    Public Class GridRowRangeEventArgs
        Inherits CancelEventArgs

        Private m_iFrom As Integer
        Private m_iTo As Integer

        Public Sub New(ByVal from As Integer, ByVal [to] As Integer)
            m_iFrom = from
            m_iTo = [to]
        End Sub

        Public ReadOnly Property From() As Integer
            Get
                Return m_iFrom
            End Get
        End Property

        Public ReadOnly Property [To]() As Integer
            Get
                Return m_iTo
            End Get
        End Property
    End Class

    Public Delegate Sub GridRowRangeEventHandler(ByVal sender As Object, ByVal e As GridRowRangeEventArgs)

    ''' <summary>The cell about to become current; handlers may cancel or move it.</summary>
    Public Class GridCurrentCellActivatingEventArgs
        Inherits CancelEventArgs

        Private m_iRow As Integer
        Private m_iCol As Integer

        Public Sub New(ByVal rowIndex As Integer, ByVal colIndex As Integer)
            m_iRow = rowIndex
            m_iCol = colIndex
        End Sub

        Public Property RowIndex() As Integer
            Get
                Return m_iRow
            End Get
            Set(ByVal value As Integer)
                m_iRow = value
            End Set
        End Property

        Public Property ColIndex() As Integer
            Get
                Return m_iCol
            End Get
            Set(ByVal value As Integer)
                m_iCol = value
            End Set
        End Property
    End Class

    Public Delegate Sub GridCurrentCellActivatingEventHandler(ByVal sender As Object, ByVal e As GridCurrentCellActivatingEventArgs)

    Public Class GridCurrentCellActivateFailedEventArgs
        Inherits GridCellEventArgs

        Public Sub New(ByVal rowIndex As Integer, ByVal colIndex As Integer)
            MyBase.New(rowIndex, colIndex)
        End Sub
    End Class

    Public Class GridCurrentCellDeactivatedEventArgs
        Inherits GridCellEventArgs

        Public Sub New(ByVal rowIndex As Integer, ByVal colIndex As Integer)
            MyBase.New(rowIndex, colIndex)
        End Sub
    End Class

    Public Delegate Sub GridCurrentCellDeactivatedEventHandler(ByVal sender As Object, ByVal e As GridCurrentCellDeactivatedEventArgs)

    Public Class GridCurrentCellMoveFailedEventArgs
        Inherits GridCellEventArgs

        Public Sub New(ByVal rowIndex As Integer, ByVal colIndex As Integer)
            MyBase.New(rowIndex, colIndex)
        End Sub
    End Class

    Public Class GridValidateFailedEventArgs
        Inherits GridCellEventArgs

        Public Sub New(ByVal rowIndex As Integer, ByVal colIndex As Integer)
            MyBase.New(rowIndex, colIndex)
        End Sub
    End Class

    Public Class GridCurrentCellMovedEventArgs
        Inherits EventArgs

        Private m_iOldRow As Integer
        Private m_iOldCol As Integer

        Public Sub New(ByVal oldRowIndex As Integer, ByVal oldColIndex As Integer)
            m_iOldRow = oldRowIndex
            m_iOldCol = oldColIndex
        End Sub

        Public ReadOnly Property OldRowIndex() As Integer
            Get
                Return m_iOldRow
            End Get
        End Property

        Public ReadOnly Property OldColIndex() As Integer
            Get
                Return m_iOldCol
            End Get
        End Property
    End Class

    Public Delegate Sub GridCurrentCellMovedEventHandler(ByVal sender As Object, ByVal e As GridCurrentCellMovedEventArgs)

    Public Class GridRowColIndexChangedEventArgs
        Inherits EventArgs

        Private m_iOldIndex As Integer

        Public Sub New(ByVal oldIndex As Integer)
            m_iOldIndex = oldIndex
        End Sub

        Public ReadOnly Property OldIndex() As Integer
            Get
                Return m_iOldIndex
            End Get
        End Property
    End Class

    Public Delegate Sub GridRowColIndexChangedEventHandler(ByVal sender As Object, ByVal e As GridRowColIndexChangedEventArgs)

End Namespace
