' Stand-in for Syncfusion's controls (Syncfusion.Windows.Forms.Grid): the grid control. GridControlBase hosts
' a DataGridView in virtual mode that shows the GridModel: grid row r / column c (row 0 = column headers,
' column 0 = row headers) are view row r-1 / view column c-1. It keeps the current cell, selections and
' edits in step with the model and raises the grid's events from the view's.
Imports System.ComponentModel
Imports System.Drawing.Printing

Namespace Syncfusion.Windows.Forms.Grid

    ''' <summary>The current cell: where it is, moving it, and the result of storing its edit.</summary>
    Public Class GridCurrentCell

        Private m_oGrid As GridControlBase
        Private m_iRow As Integer = -1
        Private m_iCol As Integer = -1
        Private m_oException As Exception

        Friend Sub New(ByVal oGrid As GridControlBase)
            m_oGrid = oGrid
        End Sub

        Public ReadOnly Property Grid() As GridControlBase
            Get
                Return m_oGrid
            End Get
        End Property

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

        Public ReadOnly Property HasCurrentCell() As Boolean
            Get
                Return m_iRow >= 0 AndAlso m_iCol >= 0
            End Get
        End Property

        Public Function HasCurrentCellAt(ByVal rowIndex As Integer, ByVal colIndex As Integer) As Boolean
            Return m_iRow = rowIndex AndAlso m_iCol = colIndex
        End Function

        Public Function HasCurrentCellAt(ByVal rowIndex As Integer) As Boolean
            Return m_iRow = rowIndex
        End Function

        Friend Sub SetPosition(ByVal iRow As Integer, ByVal iCol As Integer)
            m_iRow = iRow
            m_iCol = iCol
        End Sub

        Public ReadOnly Property IsEditing() As Boolean
            Get
                Return m_oGrid.IsEditingCell(m_iRow, m_iCol)
            End Get
        End Property

        Public ReadOnly Property IsModified() As Boolean
            Get
                Return IsEditing AndAlso m_oGrid.View.IsCurrentCellDirty
            End Get
        End Property

        ''' <summary>The error of the last edit that could not be stored, until ResetError.</summary>
        Public ReadOnly Property Exception() As Exception
            Get
                Return m_oException
            End Get
        End Property

        Friend Sub SetError(ByVal ex As Exception)
            m_oException = ex
        End Sub

        Public Sub ResetError()
            m_oException = Nothing
        End Sub

        ''' <summary>The renderer of the current cell's cell type.</summary>
        Public ReadOnly Property Renderer() As GridCellRendererBase
            Get
                If Not HasCurrentCell Then Return Nothing
                Dim oRenderer As GridCellRendererBase = m_oGrid.GetCellRenderer(m_iRow, m_iCol)
                If oRenderer.RowIndex <> m_iRow OrElse oRenderer.ColIndex <> m_iCol Then oRenderer.SetPosition(m_iRow, m_iCol)
                Return oRenderer
            End Get
        End Property

        Public ReadOnly Property Model() As GridCellModelBase
            Get
                Dim oRenderer As GridCellRendererBase = Renderer
                If oRenderer Is Nothing Then Return Nothing
                Return oRenderer.Model
            End Get
        End Property

        Public Function MoveTo(ByVal rowIndex As Integer, ByVal colIndex As Integer) As Boolean
            Return MoveTo(rowIndex, colIndex, GridSetCurrentCellOptions.None, True)
        End Function

        Public Function MoveTo(ByVal rowIndex As Integer, ByVal colIndex As Integer, ByVal options As GridSetCurrentCellOptions) As Boolean
            Return MoveTo(rowIndex, colIndex, options, True)
        End Function

        ''' <summary>Makes the cell current; returns False when the move is cancelled or fails.</summary>
        Public Function MoveTo(ByVal rowIndex As Integer, ByVal colIndex As Integer, ByVal options As GridSetCurrentCellOptions, ByVal scrollInView As Boolean) As Boolean
            Dim bMoved As Boolean = m_oGrid.MoveCurrentCell(rowIndex, colIndex, scrollInView)
            If bMoved AndAlso (options And GridSetCurrentCellOptions.SetFocus) <> 0 Then m_oGrid.Focus()
            Return bMoved
        End Function

        Public Function MoveTo(ByVal range As GridRangeInfo) As Boolean
            Return MoveTo(range.Top, range.Left)
        End Function

        ''' <summary>Sets the current cell without raising activation or starting an edit.</summary>
        Public Sub SetCurrentCellNoActivate(ByVal rowIndex As Integer, ByVal colIndex As Integer)
            m_oGrid.MoveCurrentCellQuiet(rowIndex, colIndex)
        End Sub

        Public Function Activate(ByVal rowIndex As Integer, ByVal colIndex As Integer) As Boolean
            Return MoveTo(rowIndex, colIndex)
        End Function

        Public Function Activate(ByVal rowIndex As Integer, ByVal colIndex As Integer, ByVal options As GridSetCurrentCellOptions) As Boolean
            Return MoveTo(rowIndex, colIndex, options)
        End Function

        ''' <summary>Ends the current edit (kept or discarded) and leaves the cell.</summary>
        Public Function Deactivate(ByVal discardChanges As Boolean) As Boolean
            If IsEditing Then
                If discardChanges Then
                    m_oGrid.View.CancelEdit()
                    m_oGrid.View.EndEdit()
                Else
                    If Not ConfirmChanges() Then Return False
                End If
            End If
            m_oGrid.OnCurrentCellDeactivatedInternal(m_iRow, m_iCol)
            Return True
        End Function

        ''' <summary>Stores the text being edited in the cell; False when it could not be stored.</summary>
        Public Function ConfirmChanges() As Boolean
            Return ConfirmChanges(True)
        End Function

        ''' <summary>
        ''' closeDropDown is ignored in this stub, so the call never closes an open drop-down,
        ''' unlike Syncfusion, which closes the cell's drop-down when closeDropDown is True.
        ''' </summary>
        Public Function ConfirmChanges(ByVal closeDropDown As Boolean) As Boolean
            m_oException = Nothing
            If IsEditing Then
                m_oGrid.View.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
            Return m_oException Is Nothing
        End Function

        Public Sub BeginEdit()
            m_oGrid.BeginEditCell(m_iRow, m_iCol)
        End Sub

        Public Function EndEdit() As Boolean
            If IsEditing Then Return m_oGrid.View.EndEdit()
            Return True
        End Function

        Public Sub CancelEdit()
            If IsEditing Then m_oGrid.View.CancelEdit()
        End Sub

        Public Sub Refresh()
            If HasCurrentCell Then m_oGrid.RefreshRange(GridRangeInfo.Cell(m_iRow, m_iCol))
        End Sub

        ''' <summary>True while the current cell's editing control has the focus; setting True starts editing and focuses it.</summary>
        Public Property HasControlFocus() As Boolean
            Get
                Return IsEditing AndAlso m_oGrid.EditingControl IsNot Nothing AndAlso m_oGrid.EditingControl.Focused
            End Get
            Set(ByVal value As Boolean)
                If value AndAlso HasCurrentCell Then
                    m_oGrid.BeginEditCell(m_iRow, m_iCol)
                    If m_oGrid.EditingControl IsNot Nothing Then m_oGrid.EditingControl.Focus()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The getter gives True whatever was assigned, because the setter drops the value; in
        ''' Syncfusion the property keeps what is set.
        ''' </summary>
        Public Property ActivateOnGotFocus() As Boolean
            Get
                Return True
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        Public ReadOnly Property RangeInfo() As GridRangeInfo
            Get
                Return GridRangeInfo.Cell(m_iRow, m_iCol)
            End Get
        End Property
    End Class

    ''' <summary>Where cells are on screen.</summary>
    Public Class GridViewLayout

        Private m_oGrid As GridControlBase

        Friend Sub New(ByVal oGrid As GridControlBase)
            m_oGrid = oGrid
        End Sub

        Public Function RangeInfoToRectangle(ByVal range As GridRangeInfo) As Rectangle
            Return RangeInfoToRectangle(range, True)
        End Function

        ''' <summary>Client rectangle of the range's cells in the grid (empty when not shown).</summary>
        Public Function RangeInfoToRectangle(ByVal range As GridRangeInfo, ByVal cutOff As Boolean) As Rectangle
            Dim oTopLeft As Rectangle = m_oGrid.CellRectangle(range.Top, range.Left)
            Dim oBottomRight As Rectangle = m_oGrid.CellRectangle(range.Bottom, range.Right)
            If oTopLeft.IsEmpty Then Return oBottomRight
            If oBottomRight.IsEmpty Then Return oTopLeft
            Return Rectangle.Union(oTopLeft, oBottomRight)
        End Function
    End Class

    ''' <summary>The selected ranges of the grid, read from and written to the view's selection.</summary>
    Public Class GridModelSelections

        Private m_oGrid As GridControlBase

        Friend Sub New(ByVal oGrid As GridControlBase)
            m_oGrid = oGrid
        End Sub

        ''' <summary>Ranges of whole selected rows, top to bottom; with considerCurrentCell and no selection, the current row.</summary>
        Public Function GetSelectedRows(ByVal bSelectCompleteRows As Boolean, ByVal considerCurrentCell As Boolean) As GridRangeInfoList
            Dim oRows As New SortedSet(Of Integer)
            For Each oRow As DataGridViewRow In m_oGrid.View.SelectedRows
                oRows.Add(oRow.Index + 1)
            Next
            If Not bSelectCompleteRows Then
                For Each oCell As DataGridViewCell In m_oGrid.View.SelectedCells
                    oRows.Add(oCell.RowIndex + 1)
                Next
            End If
            If oRows.Count = 0 AndAlso considerCurrentCell AndAlso m_oGrid.CurrentCell.RowIndex > 0 Then oRows.Add(m_oGrid.CurrentCell.RowIndex)
            Return ToRanges(oRows)
        End Function

        Private Shared Function ToRanges(ByVal oRows As SortedSet(Of Integer)) As GridRangeInfoList
            Dim oList As New GridRangeInfoList()
            Dim iStart As Integer = -1
            Dim iLast As Integer = -1
            For Each iRow As Integer In oRows
                If iStart < 0 Then
                    iStart = iRow
                ElseIf iRow <> iLast + 1 Then
                    oList.Add(GridRangeInfo.Rows(iStart, iLast))
                    iStart = iRow
                End If
                iLast = iRow
            Next
            If iStart >= 0 Then oList.Add(GridRangeInfo.Rows(iStart, iLast))
            Return oList
        End Function

        ''' <summary>Selected whole rows as row ranges and the other selected cells one by one.</summary>
        Public ReadOnly Property Ranges() As GridRangeInfoList
            Get
                Dim oList As GridRangeInfoList = GetSelectedRows(True, False)
                Dim oFullRows As New HashSet(Of Integer)
                For Each oRow As DataGridViewRow In m_oGrid.View.SelectedRows
                    oFullRows.Add(oRow.Index)
                Next
                For Each oCell As DataGridViewCell In m_oGrid.View.SelectedCells
                    If Not oFullRows.Contains(oCell.RowIndex) Then oList.Add(GridRangeInfo.Cell(oCell.RowIndex + 1, oCell.ColumnIndex + 1))
                Next
                Return oList
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return Ranges.Count
            End Get
        End Property

        Public Sub Clear()
            m_oGrid.View.ClearSelection()
        End Sub

        ''' <summary>
        ''' clearCurrentCell is ignored in this stub, which only clears the view's selection and
        ''' keeps the current cell, unlike Syncfusion, where True also clears the current cell.
        ''' </summary>
        Public Sub Clear(ByVal clearCurrentCell As Boolean)
            m_oGrid.View.ClearSelection()
        End Sub

        ''' <summary>Selects the cells of the range.</summary>
        Public Sub Add(ByVal range As GridRangeInfo)
            Dim oView As DataGridView = m_oGrid.View
            If range.IsTable Then
                oView.SelectAll()
                Return
            End If
            Dim oCells As GridRangeInfo = range.ExpandRange(1, 1, oView.RowCount, oView.ColumnCount)
            For iRow As Integer = oCells.Top To oCells.Bottom
                If range.IsRows Then
                    oView.Rows(iRow - 1).Selected = True
                Else
                    For iCol As Integer = oCells.Left To oCells.Right
                        oView.Rows(iRow - 1).Cells(iCol - 1).Selected = True
                    Next
                End If
            Next
        End Sub

        Public Sub SelectRange(ByVal range As GridRangeInfo, ByVal bSelect As Boolean)
            If bSelect Then
                Add(range)
            Else
                Dim oView As DataGridView = m_oGrid.View
                Dim oCells As GridRangeInfo = range.ExpandRange(1, 1, oView.RowCount, oView.ColumnCount)
                For iRow As Integer = oCells.Top To oCells.Bottom
                    If range.IsRows Then oView.Rows(iRow - 1).Selected = False
                    For iCol As Integer = oCells.Left To oCells.Right
                        oView.Rows(iRow - 1).Cells(iCol - 1).Selected = False
                    Next
                Next
            End If
        End Sub
    End Class

    ''' <summary>Prints the grid's cells (what the view shows) page by page.</summary>
    Public Class GridPrintDocument
        Inherits PrintDocument

        Private m_oGrid As GridControlBase
        Private m_iNextRow As Integer

        Public Sub New(ByVal grid As GridControlBase)
            Me.New(grid, True)
        End Sub

        Public Sub New(ByVal grid As GridControlBase, ByVal printPreview As Boolean)
            m_oGrid = grid
        End Sub

        Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
            MyBase.OnBeginPrint(e)
            m_iNextRow = 1
        End Sub

        Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
            MyBase.OnPrintPage(e)
            Dim oModel As GridModel = m_oGrid.Model
            Dim oBounds As Rectangle = e.MarginBounds
            Dim iY As Integer = oBounds.Top
            iY = PrintRow(e.Graphics, 0, oBounds, iY)
            While m_iNextRow <= oModel.RowCount
                If iY + oModel.RowHeights(m_iNextRow) > oBounds.Bottom Then
                    e.HasMorePages = True
                    Return
                End If
                If Not oModel.HideRows(m_iNextRow) Then iY = PrintRow(e.Graphics, m_iNextRow, oBounds, iY)
                m_iNextRow += 1
            End While
            e.HasMorePages = False
        End Sub

        Private Function PrintRow(ByVal g As Graphics, ByVal iRow As Integer, ByVal oBounds As Rectangle, ByVal iY As Integer) As Integer
            Dim oModel As GridModel = m_oGrid.Model
            Dim iHeight As Integer = oModel.RowHeights(iRow)
            Dim iX As Integer = oBounds.Left
            For iCol As Integer = 1 To oModel.ColCount
                Dim iWidth As Integer = oModel.ColWidths(iCol)
                If oModel.HideCols(iCol) OrElse iWidth <= 0 Then Continue For
                If iX + iWidth > oBounds.Right Then Exit For
                Dim oRect As New Rectangle(iX, iY, iWidth, iHeight)
                Dim oStyle As GridStyleInfo = m_oGrid.GetViewStyle(iRow, iCol)
                If Not oStyle.BackColor.IsEmpty Then
                    Using oBrush As New SolidBrush(oStyle.BackColor)
                        g.FillRectangle(oBrush, oRect)
                    End Using
                End If
                g.DrawRectangle(Pens.Gray, oRect)
                TextRenderer.DrawText(g, oStyle.FormattedText, oModel.ResolveFont(oStyle), oRect, Color.Black, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or TextFormatFlags.Left)
                iX += iWidth
            Next
            Return iY + iHeight
        End Function
    End Class

    ''' <summary>
    ''' Base of the grids. Shows its model in a DataGridView and raises the grid events.
    ''' </summary>
    <DefaultEvent("CellClick")> _
    Public Class GridControlBase
        Inherits Syncfusion.Windows.Forms.ScrollControl
        Implements ISupportInitialize

        Private m_oModel As GridModel
        Private WithEvents m_oView As GridView
        Private m_oCurrentCell As GridCurrentCell
        Private m_oSelections As GridModelSelections
        Private m_oViewLayout As GridViewLayout
        Private m_bSyncing As Boolean
        Private m_bViewDirty As Boolean
        Private m_bQuietMove As Boolean
        Private m_bEditText As Boolean
        Private m_bActivationCancelled As Boolean
        Private m_iEditingRow As Integer = -1
        Private m_iTopRow As Integer = 1
        Private m_oHookedEditors As New List(Of Control)
        Private m_oHiddenViewRows As New HashSet(Of Integer)
        Private m_iColumnKinds() As Integer = New Integer() {}

        Private m_iControllerOptions As GridControllerOptions = GridControllerOptions.All
        Private m_iAllowSelection As GridSelectionFlags = GridSelectionFlags.Any
        Private m_iListBoxSelectionMode As SelectionMode = SelectionMode.None
        Private m_iActivateCurrentCellBehavior As GridCellActivateAction = GridCellActivateAction.DblClickOnCell
        Private m_iShowCurrentCellBorderBehavior As GridShowCurrentCellBorder = GridShowCurrentCellBorder.AlwaysVisible
        Private m_oAlphaBlendSelectionColor As Color = Color.FromArgb(64, SystemColors.Highlight)
        Private m_bAllowDragSelectedCols As Boolean
        Private m_bAllowResizeToFit As Boolean = True
        Private m_iVScrollBehavior As GridScrollbarMode = GridScrollbarMode.Automatic
        Private m_iHScrollBehavior As GridScrollbarMode = GridScrollbarMode.Automatic
        Private m_bVScroll As Boolean = True
        Private m_bHScroll As Boolean = True
        Private m_bVerticalThumbTrack As Boolean
        Private m_bHorizontalThumbTrack As Boolean
        Private m_bEnableIntelliMouse As Boolean
        Private m_bAccessibilityEnabled As Boolean
        Private m_iResizeRowsBehavior As GridResizeCellsBehavior = GridResizeCellsBehavior.ResizeSingle
        Private m_iResizeColsBehavior As GridResizeCellsBehavior = GridResizeCellsBehavior.ResizeSingle

        Private Const KIND_TEXT As Integer = 0
        Private Const KIND_CHECK As Integer = 1

#Region " Events "

        Public Event CellClick As GridCellClickEventHandler
        Public Event CellDoubleClick As GridCellClickEventHandler
        Public Event CheckBoxClick As GridCellClickEventHandler
        Public Event PushButtonClick As GridCellEventHandler
        Public Event CellMouseHover As GridCellMouseEventHandler
        Public Event PrepareViewStyleInfo As GridPrepareViewStyleInfoEventHandler
        Public Event QueryCellInfo As GridQueryCellInfoEventHandler
        Public Event CurrentCellActivating As GridCurrentCellActivatingEventHandler
        Public Event CurrentCellActivated As EventHandler
        Public Event CurrentCellDeactivated As GridCurrentCellDeactivatedEventHandler
        Public Event CurrentCellMoved As GridCurrentCellMovedEventHandler
        Public Event CurrentCellChanged As EventHandler
        Public Event CurrentCellValidating As CancelEventHandler
        Public Event CurrentCellStartEditing As CancelEventHandler
        Public Event CurrentCellEditingComplete As EventHandler
        Public Event CurrentCellAcceptedChanges As CancelEventHandler
        Public Event CurrentCellKeyPress As KeyPressEventHandler
        Public Event CurrentCellKeyDown As KeyEventHandler
        Public Event CurrentCellKeyUp As KeyEventHandler
        Public Event CurrentCellControlGotFocus As ControlEventHandler
        Public Event CurrentCellControlLostFocus As ControlEventHandler
        Public Event CurrentCellControlDoubleClick As ControlEventHandler
        Public Event CurrentCellShowingDropDown As CancelEventHandler
        Public Event CurrentCellCloseDropDown As Syncfusion.Windows.Forms.PopupClosedEventHandler
        Public Event TopRowChanged As GridRowColIndexChangedEventHandler
        Public Event LeftColChanged As GridRowColIndexChangedEventHandler

#End Region

#Region " Construction "

        Public Sub New()
            MyBase.New()
            m_oCurrentCell = New GridCurrentCell(Me)
            m_oSelections = New GridModelSelections(Me)
            m_oViewLayout = New GridViewLayout(Me)
            m_oView = New GridView(Me)
            m_oView.Dock = DockStyle.Fill
            Me.Controls.Add(m_oView)
            m_oModel = CreateModel()
            m_oModel.Grid = Me
            Me.SetStyle(ControlStyles.Selectable, True)
            Me.Size = New Size(240, 150)
            ApplyBorder()
        End Sub

        Protected Overridable Function CreateModel() As GridModel
            Return New GridModel()
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            BeginUpdate()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            EndUpdate(True)
        End Sub

        Friend ReadOnly Property View() As DataGridView
            Get
                Return m_oView
            End Get
        End Property

        Protected Overrides Sub OnBorderStyleChanged()
            ApplyBorder()
        End Sub

        Private Sub ApplyBorder()
            If m_oView IsNot Nothing Then m_oView.BorderStyle = Me.BorderStyle
        End Sub

#End Region

#Region " Model and appearance "

        Public Property Model() As GridModel
            Get
                Return m_oModel
            End Get
            Set(ByVal value As GridModel)
                If m_oModel IsNot Nothing Then m_oModel.Grid = Nothing
                m_oModel = value
                m_oModel.Grid = Me
                OnModelReplaced()
                SyncView()
            End Set
        End Property

        Friend Overridable Sub OnModelReplaced()
        End Sub

        Default Public Property Item(ByVal rowIndex As Integer, ByVal colIndex As Integer) As GridStyleInfo
            Get
                Return m_oModel.Item(rowIndex, colIndex)
            End Get
            Set(ByVal value As GridStyleInfo)
                m_oModel.Item(rowIndex, colIndex) = value
            End Set
        End Property

        Public Overridable Property RowCount() As Integer
            Get
                Return m_oModel.RowCount
            End Get
            Set(ByVal value As Integer)
                m_oModel.RowCount = value
            End Set
        End Property

        Public Overridable Property ColCount() As Integer
            Get
                Return m_oModel.ColCount
            End Get
            Set(ByVal value As Integer)
                m_oModel.ColCount = value
            End Set
        End Property

        Public ReadOnly Property Properties() As GridModelProperties
            Get
                Return m_oModel.Properties
            End Get
        End Property

        Public Property TableStyle() As GridStyleInfo
            Get
                Return m_oModel.TableStyle
            End Get
            Set(ByVal value As GridStyleInfo)
                m_oModel.TableStyle = value
            End Set
        End Property

        Public ReadOnly Property BaseStylesMap() As GridBaseStylesMap
            Get
                Return m_oModel.BaseStylesMap
            End Get
        End Property

        Public ReadOnly Property ColStyles() As GridModelRowColStyles
            Get
                Return m_oModel.ColStyles
            End Get
        End Property

        Public ReadOnly Property RowStyles() As GridModelRowColStyles
            Get
                Return m_oModel.RowStyles
            End Get
        End Property

        Public ReadOnly Property ColWidths() As GridModelRowColSizes
            Get
                Return m_oModel.ColWidths
            End Get
        End Property

        Public ReadOnly Property RowHeights() As GridModelRowColSizes
            Get
                Return m_oModel.RowHeights
            End Get
        End Property

        Public Property [ReadOnly]() As Boolean
            Get
                Return m_oModel.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                m_oModel.ReadOnly = value
            End Set
        End Property

        Public ReadOnly Property CurrentCell() As GridCurrentCell
            Get
                Return m_oCurrentCell
            End Get
        End Property

        Public ReadOnly Property Selections() As GridModelSelections
            Get
                Return m_oSelections
            End Get
        End Property

        Public ReadOnly Property ViewLayout() As GridViewLayout
            Get
                Return m_oViewLayout
            End Get
        End Property

        Public ReadOnly Property CellRenderers() As GridCellModelCollection
            Get
                Return m_oModel.CellModels
            End Get
        End Property

        Public Property NumberedRowHeaders() As Boolean
            Get
                Return m_oModel.NumberedRowHeaders
            End Get
            Set(ByVal value As Boolean)
                m_oModel.NumberedRowHeaders = value
            End Set
        End Property

        Public Property NumberedColHeaders() As Boolean
            Get
                Return m_oModel.NumberedColHeaders
            End Get
            Set(ByVal value As Boolean)
                m_oModel.NumberedColHeaders = value
            End Set
        End Property

        Public Property DefaultRowHeight() As Integer
            Get
                Return m_oModel.RowHeights.DefaultSize
            End Get
            Set(ByVal value As Integer)
                m_oModel.RowHeights.DefaultSize = value
            End Set
        End Property

        Public Property DefaultColWidth() As Integer
            Get
                Return m_oModel.ColWidths.DefaultSize
            End Get
            Set(ByVal value As Integer)
                m_oModel.ColWidths.DefaultSize = value
            End Set
        End Property

        Public Property ControllerOptions() As GridControllerOptions
            Get
                Return m_iControllerOptions
            End Get
            Set(ByVal value As GridControllerOptions)
                m_iControllerOptions = value
                ApplyViewOptions()
            End Set
        End Property

        Public Property AllowSelection() As GridSelectionFlags
            Get
                Return m_iAllowSelection
            End Get
            Set(ByVal value As GridSelectionFlags)
                m_iAllowSelection = value
                ApplyViewOptions()
            End Set
        End Property

        ''' <summary>One or MultiExtended makes the grid select whole rows, as a list box does.</summary>
        Public Property ListBoxSelectionMode() As SelectionMode
            Get
                Return m_iListBoxSelectionMode
            End Get
            Set(ByVal value As SelectionMode)
                m_iListBoxSelectionMode = value
                ApplyViewOptions()
            End Set
        End Property

        Public Property ActivateCurrentCellBehavior() As GridCellActivateAction
            Get
                Return m_iActivateCurrentCellBehavior
            End Get
            Set(ByVal value As GridCellActivateAction)
                m_iActivateCurrentCellBehavior = value
                ApplyViewOptions()
            End Set
        End Property

        ''' <summary>
        ''' The value is stored but read nowhere in this stub, so the view always draws its own
        ''' current-cell look; Syncfusion uses it to decide whether and how the current cell's
        ''' border is drawn.
        ''' </summary>
        Public Property ShowCurrentCellBorderBehavior() As GridShowCurrentCellBorder
            Get
                Return m_iShowCurrentCellBorderBehavior
            End Get
            Set(ByVal value As GridShowCurrentCellBorder)
                m_iShowCurrentCellBorderBehavior = value
            End Set
        End Property

        Public Property AlphaBlendSelectionColor() As Color
            Get
                Return m_oAlphaBlendSelectionColor
            End Get
            Set(ByVal value As Color)
                m_oAlphaBlendSelectionColor = value
                m_oView.Invalidate()
            End Set
        End Property

        Public Property AllowDragSelectedCols() As Boolean
            Get
                Return m_bAllowDragSelectedCols
            End Get
            Set(ByVal value As Boolean)
                m_bAllowDragSelectedCols = value
                m_oView.AllowUserToOrderColumns = value
            End Set
        End Property

        ''' <summary>
        ''' The flag is stored but read nowhere here, so False does not stop the view's own
        ''' double-click auto-fit on a column divider; in Syncfusion, False turns off resizing to
        ''' fit from the header border.
        ''' </summary>
        Public Property AllowResizeToFit() As Boolean
            Get
                Return m_bAllowResizeToFit
            End Get
            Set(ByVal value As Boolean)
                m_bAllowResizeToFit = value
            End Set
        End Property

        Public Property VScrollBehavior() As GridScrollbarMode
            Get
                Return m_iVScrollBehavior
            End Get
            Set(ByVal value As GridScrollbarMode)
                m_iVScrollBehavior = value
                m_bVScroll = value <> GridScrollbarMode.Disabled
                UpdateScrollBars()
            End Set
        End Property

        Public Property HScrollBehavior() As GridScrollbarMode
            Get
                Return m_iHScrollBehavior
            End Get
            Set(ByVal value As GridScrollbarMode)
                m_iHScrollBehavior = value
                m_bHScroll = value <> GridScrollbarMode.Disabled
                UpdateScrollBars()
            End Set
        End Property

        ''' <summary>
        ''' The setter only stores the flag, so the bar changes on the next UpdateScrollBars call
        ''' (as VScrollBehavior makes), unlike Syncfusion, where setting VScroll shows or hides the
        ''' vertical bar at once.
        ''' </summary>
        Public Property VScroll() As Boolean
            Get
                Return m_bVScroll
            End Get
            Set(ByVal value As Boolean)
                m_bVScroll = value
            End Set
        End Property

        ''' <summary>
        ''' The setter only stores the flag, so the bar changes on the next UpdateScrollBars call
        ''' (as HScrollBehavior makes), unlike Syncfusion, where setting HScroll shows or hides the
        ''' horizontal bar at once.
        ''' </summary>
        Public Property HScroll() As Boolean
            Get
                Return m_bHScroll
            End Get
            Set(ByVal value As Boolean)
                m_bHScroll = value
            End Set
        End Property

        ''' <summary>Shows the scroll bars that VScroll/HScroll allow. Safe to call from another thread.</summary>
        Public Sub UpdateScrollBars()
            If m_oView.InvokeRequired Then
                If m_oView.IsHandleCreated Then m_oView.BeginInvoke(New MethodInvoker(AddressOf UpdateScrollBars))
                Return
            End If
            Dim iBars As ScrollBars = ScrollBars.None
            If m_bVScroll Then iBars = iBars Or ScrollBars.Vertical
            If m_bHScroll Then iBars = iBars Or ScrollBars.Horizontal
            If m_oView.ScrollBars <> iBars Then m_oView.ScrollBars = iBars
        End Sub

        ''' <summary>
        ''' The value is stored but read nowhere in this stub, so the view's own thumb-drag
        ''' scrolling is unchanged; in Syncfusion, True makes the grid scroll while the vertical
        ''' thumb is dragged.
        ''' </summary>
        Public Property VerticalThumbTrack() As Boolean
            Get
                Return m_bVerticalThumbTrack
            End Get
            Set(ByVal value As Boolean)
                m_bVerticalThumbTrack = value
            End Set
        End Property

        ''' <summary>
        ''' The value is stored but read nowhere in this stub, so the view's own thumb-drag
        ''' scrolling is unchanged; in Syncfusion, True makes the grid scroll while the horizontal
        ''' thumb is dragged.
        ''' </summary>
        Public Property HorizontalThumbTrack() As Boolean
            Get
                Return m_bHorizontalThumbTrack
            End Get
            Set(ByVal value As Boolean)
                m_bHorizontalThumbTrack = value
            End Set
        End Property

        ''' <summary>
        ''' The value is stored but read nowhere in this stub, so True adds no middle-button
        ''' panning, which Syncfusion's grid offers when it is set.
        ''' </summary>
        Public Property EnableIntelliMouse() As Boolean
            Get
                Return m_bEnableIntelliMouse
            End Get
            Set(ByVal value As Boolean)
                m_bEnableIntelliMouse = value
            End Set
        End Property

        Public Property AccessibilityEnabled() As Boolean
            Get
                Return m_bAccessibilityEnabled
            End Get
            Set(ByVal value As Boolean)
                m_bAccessibilityEnabled = value
            End Set
        End Property

        Public Property ResizeRowsBehavior() As GridResizeCellsBehavior
            Get
                Return m_iResizeRowsBehavior
            End Get
            Set(ByVal value As GridResizeCellsBehavior)
                m_iResizeRowsBehavior = value
                m_oView.AllowUserToResizeRows = value <> GridResizeCellsBehavior.None
            End Set
        End Property

        Public Property ResizeColsBehavior() As GridResizeCellsBehavior
            Get
                Return m_iResizeColsBehavior
            End Get
            Set(ByVal value As GridResizeCellsBehavior)
                m_iResizeColsBehavior = value
                m_oView.AllowUserToResizeColumns = value <> GridResizeCellsBehavior.None
            End Set
        End Property

        Private Sub ApplyViewOptions()
            If m_iListBoxSelectionMode = SelectionMode.One OrElse m_iListBoxSelectionMode = SelectionMode.MultiSimple OrElse m_iListBoxSelectionMode = SelectionMode.MultiExtended Then
                m_oView.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                m_oView.MultiSelect = m_iListBoxSelectionMode <> SelectionMode.One
            Else
                m_oView.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
                ' Only MultiSelect follows the selection flags here, so with
                ' GridSelectionFlags.None a single cell or a row can still be selected, unlike
                ' Syncfusion, where None allows no selection.
                m_oView.MultiSelect = (m_iAllowSelection And (GridSelectionFlags.Multiple Or GridSelectionFlags.Row Or GridSelectionFlags.Cell)) <> 0
            End If
            If m_iActivateCurrentCellBehavior = GridCellActivateAction.ClickOnCell OrElse m_iActivateCurrentCellBehavior = GridCellActivateAction.SetCurrent OrElse m_iActivateCurrentCellBehavior = GridCellActivateAction.PositionCaret OrElse m_iActivateCurrentCellBehavior = GridCellActivateAction.SelectAll Then
                m_oView.EditMode = DataGridViewEditMode.EditOnEnter
            Else
                m_oView.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
            End If
            ' ResizeCells is the only ControllerOptions flag read in this stub; clearing the other
            ' flags leaves the view's own clicking, selecting and dragging as they are, while
            ' Syncfusion turns off the matching controllers.
            m_oView.AllowUserToResizeColumns = (m_iControllerOptions And GridControllerOptions.ResizeCells) <> 0 AndAlso m_iResizeColsBehavior <> GridResizeCellsBehavior.None
        End Sub

        Public Overrides Property Font() As Font
            Get
                Return MyBase.Font
            End Get
            Set(ByVal value As Font)
                MyBase.Font = value
                If m_oView IsNot Nothing Then m_oView.Font = value
            End Set
        End Property

        Public Overrides Property ForeColor() As Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(ByVal value As Color)
                MyBase.ForeColor = value
                If m_oView IsNot Nothing Then m_oView.DefaultCellStyle.ForeColor = value
            End Set
        End Property

#End Region

#Region " Rows and columns "

        Public Sub SetColWidth(ByVal from As Integer, ByVal [to] As Integer, ByVal width As Integer)
            m_oModel.ColWidths.SetRange(from, [to], width)
        End Sub

        ''' <summary>Each column from..to its own width, in order.</summary>
        Public Sub SetColWidth(ByVal from As Integer, ByVal [to] As Integer, ByVal widths() As Integer)
            For iCol As Integer = from To [to]
                m_oModel.ColWidths.SetRange(iCol, iCol, widths(iCol - from))
            Next
        End Sub

        Public Sub SetRowHeight(ByVal from As Integer, ByVal [to] As Integer, ByVal height As Integer)
            m_oModel.RowHeights.SetRange(from, [to], height)
        End Sub

        Public Sub SetColHidden(ByVal from As Integer, ByVal [to] As Integer, ByVal hide As Boolean)
            m_oModel.HideCols.SetRange(from, [to], hide)
        End Sub

        ''' <summary>Hides or shows each column of the range by its own flag (hide(0) is column from).</summary>
        Public Sub SetColHidden(ByVal from As Integer, ByVal [to] As Integer, ByVal hide() As Boolean)
            For i As Integer = from To [to]
                m_oModel.HideCols.SetRange(i, i, hide(i - from))
            Next
        End Sub

        Public Sub SetRowHidden(ByVal from As Integer, ByVal [to] As Integer, ByVal hide As Boolean)
            m_oModel.HideRows.SetRange(from, [to], hide)
        End Sub

        Public Function GetColHidden(ByVal colIndex As Integer) As Boolean
            Return m_oModel.HideCols(colIndex)
        End Function

        Public Function GetRowHidden(ByVal rowIndex As Integer) As Boolean
            Return m_oModel.HideRows(rowIndex)
        End Function

        Public Function GetColWidth(ByVal colIndex As Integer) As Integer
            Return m_oModel.ColWidths(colIndex)
        End Function

        Public Function GetRowHeight(ByVal rowIndex As Integer) As Integer
            Return m_oModel.RowHeights(rowIndex)
        End Function

        Public Property TopRowIndex() As Integer
            Get
                If m_oView.FirstDisplayedScrollingRowIndex < 0 Then Return 1
                Return m_oView.FirstDisplayedScrollingRowIndex + 1
            End Get
            Set(ByVal value As Integer)
                If value >= 1 AndAlso value <= m_oView.RowCount Then m_oView.FirstDisplayedScrollingRowIndex = value - 1
            End Set
        End Property

        Public Property LeftColIndex() As Integer
            Get
                If m_oView.FirstDisplayedScrollingColumnIndex < 0 Then Return 1
                Return m_oView.FirstDisplayedScrollingColumnIndex + 1
            End Get
            Set(ByVal value As Integer)
                If value >= 1 AndAlso value <= m_oView.ColumnCount AndAlso m_oView.Columns(value - 1).Visible Then m_oView.FirstDisplayedScrollingColumnIndex = value - 1
            End Set
        End Property

        Public Sub ScrollCellInView(ByVal rowIndex As Integer, ByVal colIndex As Integer)
            If rowIndex >= 1 AndAlso rowIndex <= m_oView.RowCount AndAlso Not m_oView.Rows(rowIndex - 1).Displayed Then
                Try
                    m_oView.FirstDisplayedScrollingRowIndex = rowIndex - 1
                Catch ex As InvalidOperationException
                End Try
            End If
        End Sub

        ''' <summary>The grid row and column under a client point; False when the point is on no cell.</summary>
        Public Function PointToRowCol(ByVal pt As Point, ByRef rowIndex As Integer, ByRef colIndex As Integer) As Boolean
            Return PointToRowCol(pt, rowIndex, colIndex, -1)
        End Function

        Public Function PointToRowCol(ByVal pt As Point, ByRef rowIndex As Integer, ByRef colIndex As Integer, ByVal allowOutside As Integer) As Boolean
            Dim oViewPoint As Point = m_oView.PointToClient(Me.PointToScreen(pt))
            Dim oHit As DataGridView.HitTestInfo = m_oView.HitTest(oViewPoint.X, oViewPoint.Y)
            Select Case oHit.Type
                Case DataGridViewHitTestType.Cell, DataGridViewHitTestType.ColumnHeader, DataGridViewHitTestType.RowHeader, DataGridViewHitTestType.TopLeftHeader
                    rowIndex = oHit.RowIndex + 1
                    colIndex = oHit.ColumnIndex + 1
                    Return True
            End Select
            rowIndex = -1
            colIndex = -1
            Return False
        End Function

        ''' <summary>Client rectangle of one cell (headers included); empty when the cell is not shown.</summary>
        Friend Function CellRectangle(ByVal iRow As Integer, ByVal iCol As Integer) As Rectangle
            If iRow > m_oView.RowCount OrElse iCol > m_oView.ColumnCount OrElse iRow < 0 OrElse iCol < 0 Then Return Rectangle.Empty
            Dim oRect As Rectangle = m_oView.GetCellDisplayRectangle(iCol - 1, iRow - 1, False)
            If oRect.IsEmpty Then Return oRect
            oRect.Offset(m_oView.Left, m_oView.Top)
            Return oRect
        End Function

        Public Sub RefreshRange(ByVal range As GridRangeInfo)
            RefreshRange(range, False)
        End Sub

        Public Sub RefreshRange(ByVal range As GridRangeInfo, ByVal bInvalidateOnly As Boolean)
            If range.IsTable OrElse range.Top = 0 OrElse range.Left = 0 Then
                SyncView()
                Return
            End If
            Dim oCells As GridRangeInfo = range.ExpandRange(1, 1, m_oView.RowCount, m_oView.ColumnCount)
            For iRow As Integer = oCells.Top To oCells.Bottom
                If range.IsRows Then
                    m_oView.InvalidateRow(iRow - 1)
                Else
                    For iCol As Integer = oCells.Left To oCells.Right
                        m_oView.InvalidateCell(iCol - 1, iRow - 1)
                    Next
                End If
            Next
        End Sub

        Public Overrides Sub Refresh()
            SyncView()
            MyBase.Refresh()
        End Sub

        Protected Overrides Sub OnEndUpdate(ByVal update As Boolean)
            If update OrElse m_bViewDirty Then SyncView()
        End Sub

#End Region

#Region " View synchronisation "

        ''' <summary>
        ''' A style changed: repaint now and bring headers and sizes in line once the current work is done
        ''' (at once when the view has no window yet).
        ''' </summary>
        Friend Sub InvalidateView()
            If Me.IsUpdateLocked OrElse m_oModel.IsLocked Then
                m_bViewDirty = True
                Return
            End If
            If Not m_oView.IsHandleCreated OrElse m_bSyncing Then
                SyncView()
                Return
            End If
            If Not m_bViewDirty Then
                m_bViewDirty = True
                m_oView.BeginInvoke(New MethodInvoker(AddressOf SyncIfDirty))
            End If
            m_oView.Invalidate()
        End Sub

        Friend Sub InvalidateCellView(ByVal iRow As Integer, ByVal iCol As Integer)
            If Me.IsUpdateLocked OrElse m_oModel.IsLocked Then
                m_bViewDirty = True
                Return
            End If
            If iRow = 0 OrElse iCol = 0 Then
                SyncView()
            ElseIf iRow <= m_oView.RowCount AndAlso iCol <= m_oView.ColumnCount Then
                m_oView.InvalidateCell(iCol - 1, iRow - 1)
            End If
        End Sub

        ''' <summary>Brings the view's columns, rows, headers and sizes in line with the model.</summary>
        Friend Sub SyncView()
            If m_bSyncing Then Return
            If Me.IsUpdateLocked OrElse m_oModel.IsLocked Then
                m_bViewDirty = True
                Return
            End If
            If m_oView.InvokeRequired Then
                If m_oView.IsHandleCreated Then m_oView.BeginInvoke(New MethodInvoker(AddressOf SyncView))
                Return
            End If
            m_bSyncing = True
            m_bViewDirty = False
            Try
                Dim iCols As Integer = m_oModel.ColCount
                Dim iRows As Integer = m_oModel.RowCount
                Dim iKinds(Math.Max(iCols - 1, -1)) As Integer
                For iCol As Integer = 1 To iCols
                    iKinds(iCol - 1) = If(IsCheckBoxType(ColumnCellType(iCol)), KIND_CHECK, KIND_TEXT)
                Next
                If Not KindsEqual(iKinds) Then
                    If m_oView.IsCurrentCellInEditMode Then m_oView.CancelEdit()
                    m_oView.Rows.Clear()
                    m_oView.Columns.Clear()
                    For Each iKind As Integer In iKinds
                        Dim oColumn As DataGridViewColumn
                        If iKind = KIND_CHECK Then
                            ' The grid toggles check boxes itself, so that CheckBoxClick can cancel the change.
                            oColumn = New DataGridViewCheckBoxColumn()
                            oColumn.ReadOnly = True
                        Else
                            oColumn = New DataGridViewTextBoxColumn()
                        End If
                        oColumn.SortMode = DataGridViewColumnSortMode.Programmatic
                        m_oView.Columns.Add(oColumn)
                    Next
                    m_iColumnKinds = iKinds
                End If
                For iCol As Integer = 1 To iCols
                    Dim oColumn As DataGridViewColumn = m_oView.Columns(iCol - 1)
                    Dim oHeader As GridStyleInfo = m_oModel.Item(0, iCol)
                    oColumn.HeaderText = oHeader.FormattedText
                    Dim iWidth As Integer = m_oModel.ColWidths(iCol)
                    oColumn.Visible = iWidth > 0 AndAlso Not m_oModel.HideCols(iCol)
                    If iWidth > 0 Then oColumn.Width = Math.Max(iWidth, oColumn.MinimumWidth)
                    oColumn.HeaderCell.Style.Alignment = ToAlignment(oHeader)
                    If oHeader.HasFont Then oColumn.HeaderCell.Style.Font = oHeader.Font.GdipFont
                Next
                m_oView.RowHeadersVisible = m_oModel.Properties.RowHeaders AndAlso Not m_oModel.HideCols(0) AndAlso m_oModel.ColWidths(0) > 0
                If m_oView.RowHeadersVisible Then m_oView.RowHeadersWidth = Math.Max(4, m_oModel.ColWidths(0))
                m_oView.ColumnHeadersVisible = m_oModel.Properties.ColHeaders AndAlso Not m_oModel.HideRows(0) AndAlso m_oModel.RowHeights(0) > 0
                If m_oView.ColumnHeadersVisible Then m_oView.ColumnHeadersHeight = Math.Max(4, m_oModel.RowHeights(0))
                ' Mono's cells draw no text that the row is too low for: a row is at least as high as the table's font needs.
                m_oView.RowTemplate.Height = Math.Max(Math.Max(2, m_oModel.RowHeights.DefaultSize), m_oModel.ResolveFont(m_oModel.TableStyle).Height + 4)
                If iCols = 0 Then iRows = 0
                If m_oView.RowCount <> iRows Then
                    If m_oView.IsCurrentCellInEditMode Then m_oView.CancelEdit()
                    m_oView.RowCount = iRows
                End If
                Dim oHidden As New HashSet(Of Integer)(m_oModel.HideRows.Indexes)
                oHidden.UnionWith(m_oHiddenViewRows)
                m_oHiddenViewRows.Clear()
                For Each iRow As Integer In oHidden
                    If iRow < 1 OrElse iRow > iRows Then Continue For
                    If m_oModel.HideRows(iRow) Then
                        If m_oView.CurrentCell IsNot Nothing AndAlso m_oView.CurrentCell.RowIndex = iRow - 1 Then m_oView.CurrentCell = Nothing
                        m_oView.Rows(iRow - 1).Visible = False
                        m_oHiddenViewRows.Add(iRow)
                    ElseIf Not m_oView.Rows(iRow - 1).Visible Then
                        m_oView.Rows(iRow - 1).Visible = True
                    End If
                Next
                For Each iRow As Integer In New List(Of Integer)(m_oModel.RowHeights.Indexes)
                    If iRow >= 1 AndAlso iRow <= iRows Then m_oView.Rows(iRow - 1).Height = Math.Max(2, m_oModel.RowHeights(iRow))
                Next
                m_oView.BackgroundColor = m_oModel.Properties.BackgroundColor
                m_oView.GridColor = m_oModel.Properties.GridLineColor
                If m_oModel.Properties.DisplayHorzLines AndAlso m_oModel.Properties.DisplayVertLines Then
                    m_oView.CellBorderStyle = DataGridViewCellBorderStyle.Single
                ElseIf m_oModel.Properties.DisplayHorzLines Then
                    m_oView.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
                ElseIf m_oModel.Properties.DisplayVertLines Then
                    m_oView.CellBorderStyle = DataGridViewCellBorderStyle.SingleVertical
                Else
                    m_oView.CellBorderStyle = DataGridViewCellBorderStyle.None
                End If
                OnViewSynchronized()
                m_oView.Invalidate()
            Finally
                m_bSyncing = False
            End Try
        End Sub

        Friend Overridable Sub OnViewSynchronized()
        End Sub

        Private Function KindsEqual(ByVal iKinds() As Integer) As Boolean
            If iKinds.Length <> m_iColumnKinds.Length OrElse m_oView.ColumnCount <> iKinds.Length Then Return False
            For i As Integer = 0 To iKinds.Length - 1
                If iKinds(i) <> m_iColumnKinds(i) Then Return False
            Next
            Return True
        End Function

        ''' <summary>Cell type of a column as its first data row (or its column style) has it.</summary>
        Private Function ColumnCellType(ByVal iCol As Integer) As String
            Dim iRow As Integer = m_oModel.Rows.HeaderCount + 1
            Return m_oModel.GetCellStyle(iRow, iCol, False).CellType
        End Function

        Private Function IsCheckBoxType(ByVal sType As String) As Boolean
            Return TypeOf m_oModel.CellModels.Item(sType) Is GridCheckBoxCellModel
        End Function

        Private Shared Function ToAlignment(ByVal oStyle As GridStyleInfo) As DataGridViewContentAlignment
            Dim iVertical As Integer
            Select Case oStyle.VerticalAlignment
                Case GridVerticalAlignment.Top
                    iVertical = 0
                Case GridVerticalAlignment.Middle
                    iVertical = 1
                Case Else
                    iVertical = 2
            End Select
            Dim iHorizontal As Integer
            Select Case oStyle.HorizontalAlignment
                Case GridHorizontalAlignment.Left
                    iHorizontal = 0
                Case GridHorizontalAlignment.Center
                    iHorizontal = 1
                Case Else
                    iHorizontal = 2
            End Select
            Dim oValues(,) As DataGridViewContentAlignment = { _
                {DataGridViewContentAlignment.TopLeft, DataGridViewContentAlignment.TopCenter, DataGridViewContentAlignment.TopRight}, _
                {DataGridViewContentAlignment.MiddleLeft, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleRight}, _
                {DataGridViewContentAlignment.BottomLeft, DataGridViewContentAlignment.BottomCenter, DataGridViewContentAlignment.BottomRight}}
            Return oValues(iVertical, iHorizontal)
        End Function

#End Region

#Region " Cell styles, renderers and editing "

        Friend Sub RaiseQueryCellInfo(ByVal iRow As Integer, ByVal iCol As Integer, ByVal oStyle As GridStyleInfo)
            OnQueryCellInfo(New GridQueryCellInfoEventArgs(iRow, iCol, oStyle))
        End Sub

        Protected Overridable Sub OnQueryCellInfo(ByVal e As GridQueryCellInfoEventArgs)
            RaiseEvent QueryCellInfo(Me, e)
        End Sub

        ''' <summary>The style a cell is drawn with: the model's style after PrepareViewStyleInfo.</summary>
        Public Function GetViewStyle(ByVal iRow As Integer, ByVal iCol As Integer) As GridStyleInfo
            Dim oStyle As GridStyleInfo = m_oModel.GetCellStyle(iRow, iCol, True)
            oStyle.WriteBack = Nothing
            OnPrepareViewStyleInfo(New GridPrepareViewStyleInfoEventArgs(iRow, iCol, oStyle))
            Return oStyle
        End Function

        Protected Overridable Sub OnPrepareViewStyleInfo(ByVal e As GridPrepareViewStyleInfoEventArgs)
            RaiseEvent PrepareViewStyleInfo(Me, e)
        End Sub

        Friend Function GetCellRenderer(ByVal iRow As Integer, ByVal iCol As Integer) As GridCellRendererBase
            Dim sType As String = m_oModel.GetCellStyle(iRow, iCol, False).CellType
            Return m_oModel.CellModels.Item(sType).GetRenderer(Me)
        End Function

        Friend ReadOnly Property EditingControl() As Control
            Get
                Return m_oView.EditingControl
            End Get
        End Property

        Friend Function IsEditingCell(ByVal iRow As Integer, ByVal iCol As Integer) As Boolean
            Dim oCell As DataGridViewCell = m_oView.CurrentCell
            Return oCell IsNot Nothing AndAlso m_oView.IsCurrentCellInEditMode AndAlso oCell.RowIndex = iRow - 1 AndAlso oCell.ColumnIndex = iCol - 1
        End Function

        ''' <summary>True when the cell may not be edited (headers, read-only or disabled styles, read-only grid).</summary>
        Friend Overridable Function IsCellReadOnly(ByVal iRow As Integer, ByVal iCol As Integer) As Boolean
            If m_oModel.ReadOnly OrElse m_oModel.IsHeaderCell(iRow, iCol) Then Return True
            Dim oStyle As GridStyleInfo = m_oModel.GetCellStyle(iRow, iCol, True)
            If TypeOf m_oModel.CellModels.Item(oStyle.CellType) Is GridStaticCellModel Then Return True
            Return oStyle.ReadOnly OrElse Not oStyle.Enabled
        End Function

        Friend Sub BeginEditCell(ByVal iRow As Integer, ByVal iCol As Integer)
            If iRow < 1 OrElse iCol < 1 OrElse iRow > m_oView.RowCount OrElse iCol > m_oView.ColumnCount Then Return
            If Not m_oCurrentCell.HasCurrentCellAt(iRow, iCol) Then MoveCurrentCell(iRow, iCol, True)
            If Not m_oView.IsCurrentCellInEditMode Then m_oView.BeginEdit(False)
        End Sub

        ''' <summary>
        ''' Stores an edited value in a cell after the style's validation rules; on failure the error is
        ''' kept in CurrentCell.Exception and the failure is reported through the overridable handlers.
        ''' </summary>
        Friend Function StoreEditedValue(ByVal iRow As Integer, ByVal iCol As Integer, ByVal oValue As Object) As Boolean
            Try
                Dim oStyle As GridStyleInfo = m_oModel.GetCellStyle(iRow, iCol, False)
                If TypeOf oValue Is String Then
                    Dim sMessage As String = oStyle.ValidateValue.Validate(CStr(oValue), oStyle.Culture)
                    If sMessage IsNot Nothing Then
                        m_oCurrentCell.SetError(New FormatException(sMessage))
                        OnValidateFailed(New GridValidateFailedEventArgs(iRow, iCol))
                        Return False
                    End If
                    Dim oListValue As Object = Nothing
                    If oStyle.TryLookupValue(CStr(oValue), oListValue) Then
                        oValue = oListValue
                    Else
                        oValue = oStyle.ParseText(CStr(oValue))
                    End If
                    If TypeOf oValue Is String AndAlso CStr(oValue) = "" AndAlso Not oStyle.HasValue("CellValueType") AndAlso m_oModel.Binder Is Nothing Then oValue = ""
                End If
                m_oModel.StoreCellValue(iRow, iCol, "CellValue", oValue)
                m_oCurrentCell.ResetError()
                Return True
            Catch ex As Exception
                m_oCurrentCell.SetError(ex)
                OnCurrentCellConfirmChangesFailed(EventArgs.Empty)
                Return False
            End Try
        End Function

        ''' <summary>Paints a cell's background and text as the view prepared them, and its background image.</summary>
        Friend Sub PaintCellContent(ByVal g As Graphics, ByVal rect As Rectangle, ByVal iRow As Integer, ByVal iCol As Integer, ByVal oStyle As GridStyleInfo)
            Dim e As DataGridViewCellPaintingEventArgs = m_oView.PaintingArgs
            If e IsNot Nothing Then
                e.Paint(e.ClipBounds, DataGridViewPaintParts.All)
            Else
                Using oBrush As New SolidBrush(If(oStyle.BackColor.IsEmpty, SystemColors.Window, oStyle.BackColor))
                    g.FillRectangle(oBrush, rect)
                End Using
                TextRenderer.DrawText(g, oStyle.FormattedText, m_oModel.ResolveFont(oStyle), rect, SystemColors.WindowText, TextFormatFlags.VerticalCenter)
            End If
            Dim oImage As Image = oStyle.BackgroundImage
            If oImage IsNot Nothing Then
                Dim oTarget As Rectangle
                Select Case oStyle.BackgroundImageMode
                    Case GridBackgroundImageMode.StretchImage
                        oTarget = rect
                    Case GridBackgroundImageMode.Center
                        oTarget = New Rectangle(rect.Left + (rect.Width - oImage.Width) \ 2, rect.Top + (rect.Height - oImage.Height) \ 2, oImage.Width, oImage.Height)
                    Case Else
                        oTarget = New Rectangle(rect.Left + 1, rect.Top + (rect.Height - oImage.Height) \ 2, oImage.Width, oImage.Height)
                End Select
                Dim oOldClip As Region = g.Clip
                g.SetClip(rect)
                g.DrawImage(oImage, oTarget)
                g.Clip = oOldClip
            End If
        End Sub

        Friend Sub RaiseCurrentCellCloseDropDown(ByVal e As Syncfusion.Windows.Forms.PopupClosedEventArgs)
            RaiseEvent CurrentCellCloseDropDown(Me, e)
        End Sub

        Friend Sub RaisePushButtonClick(ByVal iRow As Integer, ByVal iCol As Integer)
            RaiseEvent PushButtonClick(Me, New GridCellEventArgs(iRow, iCol))
        End Sub

#End Region

#Region " Current cell "

        ''' <summary>Moves the view's current cell (column 0 keeps the row and leaves no cell current in the view).</summary>
        Friend Function MoveCurrentCell(ByVal iRow As Integer, ByVal iCol As Integer, ByVal bScroll As Boolean) As Boolean
            SyncIfDirty()
            If iRow < 0 OrElse iCol < 0 OrElse iRow > m_oModel.RowCount OrElse iCol > m_oModel.ColCount Then
                OnCurrentCellMoveFailed(New GridCurrentCellMoveFailedEventArgs(iRow, iCol))
                Return False
            End If
            If iRow = 0 OrElse iCol = 0 OrElse iRow > m_oView.RowCount OrElse iCol > m_oView.ColumnCount OrElse Not m_oView.Columns(iCol - 1).Visible OrElse Not m_oView.Rows(iRow - 1).Visible Then
                Dim iOldRow As Integer = m_oCurrentCell.RowIndex
                Dim iOldCol As Integer = m_oCurrentCell.ColIndex
                m_oCurrentCell.SetPosition(iRow, iCol)
                If iRow >= 1 AndAlso iRow <= m_oView.RowCount AndAlso bScroll Then ScrollCellInView(iRow, iCol)
                If iOldRow <> iRow OrElse iOldCol <> iCol Then OnCurrentCellMoved(New GridCurrentCellMovedEventArgs(iOldRow, iOldCol))
                Return True
            End If
            Try
                m_oView.CurrentCell = m_oView.Rows(iRow - 1).Cells(iCol - 1)
            Catch ex As InvalidOperationException
                OnCurrentCellMoveFailed(New GridCurrentCellMoveFailedEventArgs(iRow, iCol))
                Return False
            End Try
            If m_oView.CurrentCell Is Nothing OrElse m_oView.CurrentCell.RowIndex <> iRow - 1 OrElse m_oView.CurrentCell.ColumnIndex <> iCol - 1 Then
                Return False
            End If
            If bScroll Then ScrollCellInView(iRow, iCol)
            Return True
        End Function

        Friend Sub MoveCurrentCellQuiet(ByVal iRow As Integer, ByVal iCol As Integer)
            m_bQuietMove = True
            Try
                MoveCurrentCell(iRow, iCol, False)
                m_oCurrentCell.SetPosition(iRow, iCol)
            Finally
                m_bQuietMove = False
            End Try
        End Sub

        Private Sub SyncIfDirty()
            If m_bViewDirty AndAlso Not Me.IsUpdateLocked AndAlso Not m_oModel.IsLocked Then SyncView()
        End Sub

        Friend Sub OnCurrentCellDeactivatedInternal(ByVal iRow As Integer, ByVal iCol As Integer)
            If iRow >= 0 AndAlso iCol >= 0 Then
                GetCellRenderer(iRow, iCol).PerformDeactivate()
            End If
            OnCurrentCellDeactivated(New GridCurrentCellDeactivatedEventArgs(iRow, iCol))
        End Sub

        Protected Overridable Sub OnCurrentCellActivating(ByVal e As GridCurrentCellActivatingEventArgs)
            RaiseEvent CurrentCellActivating(Me, e)
        End Sub

        Protected Overridable Sub OnCurrentCellActivated(ByVal e As EventArgs)
            RaiseEvent CurrentCellActivated(Me, e)
        End Sub

        Protected Overridable Sub OnCurrentCellDeactivated(ByVal e As GridCurrentCellDeactivatedEventArgs)
            RaiseEvent CurrentCellDeactivated(Me, e)
        End Sub

        Protected Overridable Sub OnCurrentCellMoved(ByVal e As GridCurrentCellMovedEventArgs)
            RaiseEvent CurrentCellMoved(Me, e)
        End Sub

        Protected Overridable Sub OnCurrentCellChanged(ByVal e As EventArgs)
            RaiseEvent CurrentCellChanged(Me, e)
        End Sub

        Protected Overridable Sub OnCurrentCellValidating(ByVal e As CancelEventArgs)
            RaiseEvent CurrentCellValidating(Me, e)
        End Sub

        ''' <summary>
        ''' Empty in this stub, so no CurrentCellDeactivateFailed event is raised, unlike
        ''' Syncfusion, whose handler raises that event.
        ''' </summary>
        Protected Overridable Sub OnCurrentCellDeactivateFailed(ByVal e As EventArgs)
        End Sub

        ''' <summary>
        ''' Empty in this stub, so a refused move, such as the out-of-range case in MoveCurrentCell,
        ''' raises no CurrentCellMoveFailed event, unlike Syncfusion, whose handler raises it.
        ''' </summary>
        Protected Overridable Sub OnCurrentCellMoveFailed(ByVal e As GridCurrentCellMoveFailedEventArgs)
        End Sub

        ''' <summary>
        ''' Empty in this stub, so an exception caught in StoreEditedValue raises no
        ''' CurrentCellConfirmChangesFailed event, unlike Syncfusion, whose handler raises it; the
        ''' error is still kept in CurrentCell.Exception.
        ''' </summary>
        Protected Overridable Sub OnCurrentCellConfirmChangesFailed(ByVal e As EventArgs)
        End Sub

        ''' <summary>
        ''' Empty in this stub, so no CurrentCellActivateFailed event is raised, unlike Syncfusion,
        ''' whose handler raises that event.
        ''' </summary>
        Protected Overridable Sub OnCurrentCellActivateFailed(ByVal e As GridCurrentCellActivateFailedEventArgs)
        End Sub

        Protected Overridable Sub OnValidateFailed(ByVal e As GridValidateFailedEventArgs)
        End Sub

        Protected Overridable Sub OnCellClick(ByVal e As GridCellClickEventArgs)
            RaiseEvent CellClick(Me, e)
        End Sub

        Protected Overridable Sub OnCellDoubleClick(ByVal e As GridCellClickEventArgs)
            RaiseEvent CellDoubleClick(Me, e)
        End Sub

        Protected Overridable Sub OnCheckBoxClick(ByVal e As GridCellClickEventArgs)
            RaiseEvent CheckBoxClick(Me, e)
        End Sub

        Protected Overridable Sub OnCellMouseHover(ByVal e As GridCellMouseEventArgs)
            RaiseEvent CellMouseHover(Me, e)
        End Sub

        ''' <summary>Row hooks for the data bound grid.</summary>
        Friend Overridable Sub OnViewRowEnter(ByVal iRow As Integer)
        End Sub

        Friend Overridable Sub OnViewRowLeave(ByVal iRow As Integer)
        End Sub

        Friend Overridable Function OnViewRowValidating(ByVal iRow As Integer) As Boolean
            Return True
        End Function

        Friend Overridable Function OnViewCancelRow(ByVal iRow As Integer) As Boolean
            Return False
        End Function

        Friend Overridable Sub OnViewRowEditing(ByVal iRow As Integer)
        End Sub

        Friend Overridable Sub OnViewHeaderClick(ByVal iCol As Integer, ByVal bDoubleClick As Boolean)
        End Sub

#End Region

#Region " View events "

        Private Sub m_oView_CellValueNeeded(ByVal sender As Object, ByVal e As DataGridViewCellValueEventArgs) Handles m_oView.CellValueNeeded
            Dim oStyle As GridStyleInfo = m_oModel.GetCellStyle(e.RowIndex + 1, e.ColumnIndex + 1, True)
            If TypeOf m_oView.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then
                e.Value = IsChecked(oStyle)
            Else
                e.Value = oStyle.Text
            End If
        End Sub

        Private Shared Function IsChecked(ByVal oStyle As GridStyleInfo) As Boolean
            Dim oValue As Object = oStyle.CellValue
            If oValue Is Nothing OrElse TypeOf oValue Is DBNull Then Return False
            If TypeOf oValue Is Boolean Then Return CBool(oValue)
            Return String.Equals(Convert.ToString(oValue, Globalization.CultureInfo.InvariantCulture), oStyle.CheckBoxOptions.CheckedValue, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Sub m_oView_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs) Handles m_oView.CellFormatting
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim oStyle As GridStyleInfo = GetViewStyle(e.RowIndex + 1, e.ColumnIndex + 1)
            If Not TypeOf m_oView.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then
                e.Value = If(m_bEditText AndAlso Not oStyle.IsListLookup(), oStyle.Text, oStyle.FormattedText)
                e.FormattingApplied = True
            End If
            Dim oBack As Color = oStyle.BackColor
            If Not oBack.IsEmpty Then
                e.CellStyle.BackColor = oBack
                e.CellStyle.SelectionBackColor = Blend(m_oAlphaBlendSelectionColor, oBack)
            ElseIf Not m_oAlphaBlendSelectionColor.IsEmpty Then
                e.CellStyle.SelectionBackColor = Blend(m_oAlphaBlendSelectionColor, e.CellStyle.BackColor)
            End If
            If Not oStyle.TextColor.IsEmpty Then e.CellStyle.ForeColor = oStyle.TextColor
            e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor
            If oStyle.HasFont Then e.CellStyle.Font = oStyle.Font.GdipFont
            e.CellStyle.Alignment = ToAlignment(oStyle)
            e.CellStyle.WrapMode = If(oStyle.WrapText, DataGridViewTriState.True, DataGridViewTriState.False)
        End Sub

        Private Shared Function Blend(ByVal oOver As Color, ByVal oBack As Color) As Color
            If oBack.IsEmpty OrElse oBack.A = 0 Then oBack = SystemColors.Window
            Dim dAlpha As Double = oOver.A / 255.0
            If oOver.A = 255 Then dAlpha = 0.25
            Return Color.FromArgb(CInt(oOver.R * dAlpha + oBack.R * (1 - dAlpha)), CInt(oOver.G * dAlpha + oBack.G * (1 - dAlpha)), CInt(oOver.B * dAlpha + oBack.B * (1 - dAlpha)))
        End Function

        Private Sub m_oView_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles m_oView.CellPainting
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim iRow As Integer = e.RowIndex + 1
            Dim iCol As Integer = e.ColumnIndex + 1
            Dim oStyle As GridStyleInfo = GetViewStyle(iRow, iCol)
            Dim oRenderer As GridCellRendererBase = m_oModel.CellModels.Item(oStyle.CellType).GetRenderer(Me)
            If oRenderer.Buttons.Count = 0 AndAlso oStyle.BackgroundImage Is Nothing AndAlso oRenderer.GetType() Is GetType(GridTextBoxCellRenderer) Then Return
            If oRenderer.GetType() Is GetType(GridStaticCellRenderer) AndAlso oStyle.BackgroundImage Is Nothing Then Return
            m_oView.PaintingArgs = e
            Try
                oRenderer.PerformDraw(e.Graphics, e.CellBounds, iRow, iCol, oStyle)
            Finally
                m_oView.PaintingArgs = Nothing
            End Try
            e.Handled = True
        End Sub

        Private Sub m_oView_CellValuePushed(ByVal sender As Object, ByVal e As DataGridViewCellValueEventArgs) Handles m_oView.CellValuePushed
            Dim iRow As Integer = e.RowIndex + 1
            Dim iCol As Integer = e.ColumnIndex + 1
            If TypeOf m_oView.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then
                Dim oStyle As GridStyleInfo = m_oModel.GetCellStyle(iRow, iCol, False)
                Dim sValue As String = If(CBool(e.Value), oStyle.CheckBoxOptions.CheckedValue, oStyle.CheckBoxOptions.UncheckedValue)
                If TypeOf oStyle.CellValue Is Boolean Then
                    StoreEditedValue(iRow, iCol, CBool(e.Value))
                Else
                    StoreEditedValue(iRow, iCol, sValue)
                End If
            Else
                StoreEditedValue(iRow, iCol, If(e.Value Is Nothing, "", Convert.ToString(e.Value)))
            End If
        End Sub

        Private Sub m_oView_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles m_oView.CellBeginEdit
            Dim iRow As Integer = e.RowIndex + 1
            Dim iCol As Integer = e.ColumnIndex + 1
            If m_bActivationCancelled OrElse IsCellReadOnly(iRow, iCol) Then
                e.Cancel = True
                Return
            End If
            Dim oStyle As GridStyleInfo = m_oModel.GetCellStyle(iRow, iCol, True)
            If (oStyle.DropDownStyle = GridDropDownStyle.Exclusive OrElse oStyle.ExclusiveChoiceList) AndAlso TypeOf m_oModel.CellModels.Item(oStyle.CellType) Is GridComboBoxCellModel Then
                e.Cancel = True
                Return
            End If
            Dim oArgs As New CancelEventArgs()
            RaiseEvent CurrentCellStartEditing(Me, oArgs)
            If oArgs.Cancel Then
                e.Cancel = True
                Return
            End If
            If m_iEditingRow <> iRow Then
                m_iEditingRow = iRow
                OnViewRowEditing(iRow)
            End If
            m_bEditText = True
        End Sub

        Private Sub m_oView_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles m_oView.CellEndEdit
            m_bEditText = False
            RaiseEvent CurrentCellEditingComplete(Me, EventArgs.Empty)
        End Sub

        Private Sub m_oView_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles m_oView.EditingControlShowing
            m_bEditText = False
            Dim oControl As Control = e.Control
            If Not m_oHookedEditors.Contains(oControl) Then
                m_oHookedEditors.Add(oControl)
                AddHandler oControl.TextChanged, AddressOf Editor_TextChanged
                AddHandler oControl.KeyPress, AddressOf Editor_KeyPress
                AddHandler oControl.KeyDown, AddressOf Editor_KeyDown
                AddHandler oControl.KeyUp, AddressOf Editor_KeyUp
                AddHandler oControl.GotFocus, AddressOf Editor_GotFocus
                AddHandler oControl.LostFocus, AddressOf Editor_LostFocus
                AddHandler oControl.DoubleClick, AddressOf Editor_DoubleClick
            End If
            Dim oTextBox As TextBox = TryCast(oControl, TextBox)
            If oTextBox IsNot Nothing AndAlso m_oCurrentCell.HasCurrentCell Then
                oTextBox.MaxLength = m_oModel.GetCellStyle(m_oCurrentCell.RowIndex, m_oCurrentCell.ColIndex, False).MaxLength
                If oTextBox.MaxLength = 0 Then oTextBox.MaxLength = 32767
            End If
        End Sub

        Private Sub Editor_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            If m_oView.IsCurrentCellInEditMode Then OnCurrentCellChanged(EventArgs.Empty)
        End Sub

        Private Sub Editor_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            RaiseEvent CurrentCellKeyPress(Me, e)
        End Sub

        Private Sub Editor_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            RaiseEvent CurrentCellKeyDown(Me, e)
        End Sub

        Private Sub Editor_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            RaiseEvent CurrentCellKeyUp(Me, e)
        End Sub

        Private Sub Editor_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent CurrentCellControlGotFocus(Me, New ControlEventArgs(CType(sender, Control)))
        End Sub

        Private Sub Editor_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent CurrentCellControlLostFocus(Me, New ControlEventArgs(CType(sender, Control)))
        End Sub

        Private Sub Editor_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent CurrentCellControlDoubleClick(Me, New ControlEventArgs(CType(sender, Control)))
        End Sub

        Private Sub m_oView_CellEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles m_oView.CellEnter
            Dim iRow As Integer = e.RowIndex + 1
            Dim iCol As Integer = e.ColumnIndex + 1
            Dim iOldRow As Integer = m_oCurrentCell.RowIndex
            Dim iOldCol As Integer = m_oCurrentCell.ColIndex
            m_bActivationCancelled = False
            If m_bQuietMove Then
                m_oCurrentCell.SetPosition(iRow, iCol)
                Return
            End If
            Dim oArgs As New GridCurrentCellActivatingEventArgs(iRow, iCol)
            OnCurrentCellActivating(oArgs)
            If oArgs.Cancel OrElse oArgs.RowIndex <> iRow OrElse oArgs.ColIndex <> iCol Then
                m_bActivationCancelled = True
                If oArgs.Cancel Then
                    m_oCurrentCell.SetPosition(iRow, iCol)
                Else
                    m_oCurrentCell.SetPosition(oArgs.RowIndex, oArgs.ColIndex)
                End If
            Else
                m_oCurrentCell.SetPosition(iRow, iCol)
                GetCellRenderer(iRow, iCol).PerformInitialize(iRow, iCol)
                OnCurrentCellActivated(EventArgs.Empty)
            End If
            If iOldRow <> m_oCurrentCell.RowIndex OrElse iOldCol <> m_oCurrentCell.ColIndex Then OnCurrentCellMoved(New GridCurrentCellMovedEventArgs(iOldRow, iOldCol))
        End Sub

        Private Sub m_oView_CellLeave(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles m_oView.CellLeave
            If m_bQuietMove Then Return
            OnCurrentCellDeactivatedInternal(e.RowIndex + 1, e.ColumnIndex + 1)
        End Sub

        Private Sub m_oView_CellValidating(ByVal sender As Object, ByVal e As DataGridViewCellValidatingEventArgs) Handles m_oView.CellValidating
            If m_bQuietMove Then Return
            Dim oArgs As New CancelEventArgs()
            OnCurrentCellValidating(oArgs)
            If oArgs.Cancel Then e.Cancel = True
        End Sub

        Private Sub m_oView_RowEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles m_oView.RowEnter
            If m_bQuietMove OrElse m_oView.MovingInRow Then Return
            OnViewRowEnter(e.RowIndex + 1)
        End Sub

        Private Sub m_oView_RowValidating(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles m_oView.RowValidating
            If m_bQuietMove Then Return
            If Not OnViewRowValidating(e.RowIndex + 1) Then e.Cancel = True
        End Sub

        Private Sub m_oView_RowLeave(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles m_oView.RowLeave
            If m_oView.MovingInRow Then Return
            m_iEditingRow = -1
            If m_bQuietMove Then Return
            OnViewRowLeave(e.RowIndex + 1)
        End Sub

        Private Sub m_oView_CellMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles m_oView.CellMouseClick
            Dim iRow As Integer = e.RowIndex + 1
            Dim iCol As Integer = e.ColumnIndex + 1
            Dim oArgs As New GridCellClickEventArgs(iRow, iCol, New MouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta))
            OnCellClick(oArgs)
            If oArgs.Cancel Then Return
            If e.RowIndex = -1 AndAlso e.ColumnIndex >= 0 Then
                OnViewHeaderClick(iCol, False)
                Return
            End If
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim oStyle As GridStyleInfo = GetViewStyle(iRow, iCol)
            Dim oRenderer As GridCellRendererBase = m_oModel.CellModels.Item(oStyle.CellType).GetRenderer(Me)
            Dim oCell As Rectangle = m_oView.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False)
            Dim oPoint As New Point(oCell.Left + e.X, oCell.Top + e.Y)
            oRenderer.PerformClick(oCell, oPoint, iRow, iCol, oStyle)
        End Sub

        Private Sub m_oView_CellMouseDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles m_oView.CellMouseDoubleClick
            Dim iRow As Integer = e.RowIndex + 1
            Dim iCol As Integer = e.ColumnIndex + 1
            Dim oArgs As New GridCellClickEventArgs(iRow, iCol, New MouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta))
            OnCellDoubleClick(oArgs)
            If oArgs.Cancel Then Return
            If e.RowIndex = -1 AndAlso e.ColumnIndex >= 0 Then
                OnViewHeaderClick(iCol, True)
            ElseIf e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso m_iActivateCurrentCellBehavior = GridCellActivateAction.DblClickOnCell AndAlso Not m_oView.IsCurrentCellInEditMode Then
                m_oView.BeginEdit(True)
            End If
        End Sub

        Private Sub m_oView_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles m_oView.CellContentClick
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            If TypeOf m_oView.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then ToggleCheckBox(e.RowIndex + 1, e.ColumnIndex + 1)
        End Sub

        ''' <summary>Raises CheckBoxClick and, unless cancelled, stores the other check value in the cell.</summary>
        Private Sub ToggleCheckBox(ByVal iRow As Integer, ByVal iCol As Integer)
            If IsCellReadOnly(iRow, iCol) Then Return
            Dim oArgs As New GridCellClickEventArgs(iRow, iCol, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            OnCheckBoxClick(oArgs)
            If oArgs.Cancel Then Return
            Dim oStyle As GridStyleInfo = m_oModel.GetCellStyle(iRow, iCol, True)
            Dim bChecked As Boolean = Not IsChecked(oStyle)
            If TypeOf oStyle.CellValue Is Boolean OrElse oStyle.CellValueType Is GetType(Boolean) Then
                StoreEditedValue(iRow, iCol, bChecked)
            Else
                StoreEditedValue(iRow, iCol, If(bChecked, oStyle.CheckBoxOptions.CheckedValue, oStyle.CheckBoxOptions.UncheckedValue))
            End If
            If iRow <= m_oView.RowCount AndAlso iCol <= m_oView.ColumnCount Then m_oView.InvalidateCell(iCol - 1, iRow - 1)
            OnCurrentCellChanged(EventArgs.Empty)
        End Sub

        Private Sub m_oView_CellMouseEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles m_oView.CellMouseEnter
            Dim oPoint As Point = m_oView.PointToClient(Control.MousePosition)
            OnCellMouseHover(New GridCellMouseEventArgs(e.RowIndex + 1, e.ColumnIndex + 1, New MouseEventArgs(MouseButtons.None, 0, oPoint.X, oPoint.Y, 0)))
        End Sub

        Private Sub m_oView_CellToolTipTextNeeded(ByVal sender As Object, ByVal e As DataGridViewCellToolTipTextNeededEventArgs) Handles m_oView.CellToolTipTextNeeded
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim sTip As String = m_oModel.GetCellStyle(e.RowIndex + 1, e.ColumnIndex + 1, True).CellTipText
            If sTip <> "" Then e.ToolTipText = sTip
        End Sub

        Private Sub m_oView_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles m_oView.Scroll
            If e.ScrollOrientation = ScrollOrientation.VerticalScroll Then
                Dim iTop As Integer = TopRowIndex
                If iTop <> m_iTopRow Then
                    Dim iOld As Integer = m_iTopRow
                    m_iTopRow = iTop
                    RaiseEvent TopRowChanged(Me, New GridRowColIndexChangedEventArgs(iOld))
                End If
            Else
                RaiseEvent LeftColChanged(Me, New GridRowColIndexChangedEventArgs(e.OldValue))
            End If
        End Sub

        Private Sub m_oView_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles m_oView.DataError
            m_oCurrentCell.SetError(e.Exception)
            e.ThrowException = False
        End Sub

        Private Sub m_oView_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles m_oView.KeyDown
            If m_oCurrentCell.HasCurrentCell Then RaiseEvent CurrentCellKeyDown(Me, e)
            If e.Handled Then Return
            Me.OnKeyDown(e)
            If e.Handled Then Return
            If e.KeyCode = Keys.Escape AndAlso Not m_oView.IsCurrentCellInEditMode AndAlso m_oCurrentCell.RowIndex > 0 Then
                If OnViewCancelRow(m_oCurrentCell.RowIndex) Then e.Handled = True
            End If
            If (e.KeyCode = Keys.F4 OrElse (e.Alt AndAlso e.KeyCode = Keys.Down)) AndAlso m_oCurrentCell.HasCurrentCell Then
                Dim oCombo As GridComboBoxCellRenderer = TryCast(m_oCurrentCell.Renderer, GridComboBoxCellRenderer)
                If oCombo IsNot Nothing Then
                    oCombo.ShowDropDown()
                    e.Handled = True
                End If
            End If
        End Sub

        Private Sub m_oView_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles m_oView.KeyPress
            If m_oCurrentCell.HasCurrentCell Then RaiseEvent CurrentCellKeyPress(Me, e)
            If Not e.Handled Then Me.OnKeyPress(e)
        End Sub

        Private Sub m_oView_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles m_oView.KeyUp
            Me.OnKeyUp(e)
        End Sub

        Private Function ToHost(ByVal e As MouseEventArgs) As MouseEventArgs
            Return New MouseEventArgs(e.Button, e.Clicks, e.X + m_oView.Left, e.Y + m_oView.Top, e.Delta)
        End Function

        Private Sub m_oView_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles m_oView.MouseDown
            Me.OnMouseDown(ToHost(e))
        End Sub

        Private Sub m_oView_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles m_oView.MouseUp
            Me.OnMouseUp(ToHost(e))
        End Sub

        Private Sub m_oView_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles m_oView.MouseMove
            Me.OnMouseMove(ToHost(e))
        End Sub

        Private Sub m_oView_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles m_oView.MouseClick
            Me.OnMouseClick(ToHost(e))
        End Sub

        Private Sub m_oView_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_oView.Click
            Me.OnClick(e)
        End Sub

        Private Sub m_oView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles m_oView.DoubleClick
            Me.OnDoubleClick(e)
        End Sub

        Private Sub m_oView_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles m_oView.MouseEnter
            Me.OnMouseEnter(e)
        End Sub

        Private Sub m_oView_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles m_oView.MouseLeave
            Me.OnMouseLeave(e)
        End Sub

        Private Sub m_oView_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles m_oView.MouseHover
            Me.OnMouseHover(e)
        End Sub

        Private Sub m_oView_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles m_oView.GotFocus
            Me.OnGotFocus(e)
        End Sub

        Private Sub m_oView_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles m_oView.LostFocus
            Me.OnLostFocus(e)
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            If Not m_oView.ContainsFocus AndAlso Not m_oView.Focused Then m_oView.Focus()
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            SyncView()
        End Sub

        Friend Sub ViewSetCursor(ByRef m As Message)
            OnSetCursor(m)
        End Sub

        Protected Overrides Sub OnSetCursor(ByRef m As Message)
            m_oView.BaseSetCursor(m)
        End Sub

#End Region

        ''' <summary>The DataGridView showing the grid; it hands WM_SETCURSOR to the grid.</summary>
        Private Class GridView
            Inherits DataGridView

            Private m_oGrid As GridControlBase
            Friend PaintingArgs As DataGridViewCellPaintingEventArgs

            Private Const WM_SETCURSOR As Integer = &H20

            Public Sub New(ByVal oGrid As GridControlBase)
                m_oGrid = oGrid
                Me.VirtualMode = True
                Me.AllowUserToAddRows = False
                Me.AllowUserToDeleteRows = False
                Me.AutoGenerateColumns = False
                Me.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
                Me.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
                Me.RowHeadersWidth = 20
                Me.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                Me.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
                Me.ShowCellToolTips = True
                Me.StandardTab = False
                Me.DoubleBuffered = True
            End Sub

            Protected Overrides Sub WndProc(ByRef m As Message)
                If m.Msg = WM_SETCURSOR Then
                    m_oGrid.ViewSetCursor(m)
                Else
                    MyBase.WndProc(m)
                End If
            End Sub

            Friend Sub BaseSetCursor(ByRef m As Message)
                MyBase.WndProc(m)
            End Sub

            ''' <summary>True while the current cell moves to another cell of its row (Mono's view raises RowLeave and RowEnter then too).</summary>
            Friend MovingInRow As Boolean

            Protected Overrides Function SetCurrentCellAddressCore(ByVal columnIndex As Integer, ByVal rowIndex As Integer, ByVal setAnchorCellAddress As Boolean, ByVal validateCurrentCell As Boolean, ByVal throughMouseClick As Boolean) As Boolean
                MovingInRow = rowIndex = CurrentCellAddress.Y
                Try
                    Return MyBase.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick)
                Finally
                    MovingInRow = False
                End Try
            End Function
        End Class

    End Class

    ''' <summary>A grid whose cells hold the values set on them.</summary>
    Public Class GridControl
        Inherits GridControlBase

        Public Sub New()
            MyBase.New()
        End Sub
    End Class

End Namespace
