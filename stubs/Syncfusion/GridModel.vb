' Stand-in for Syncfusion's controls (Syncfusion.Windows.Forms.Grid): the grid model - row and column counts,
' stored cell styles, column and row styles, sizes, hidden rows and columns, base styles, cell models and
' the text exchange used for import and export.
Imports System.Globalization

Namespace Syncfusion.Windows.Forms.Grid

    Public Enum GridRangeInfoType
        Empty = 0
        Cells = 1
        Rows = 2
        Cols = 3
        Table = 4
    End Enum

    ''' <summary>A rectangular range of cells, whole rows, whole columns or the whole table.</summary>
    Public Class GridRangeInfo

        Private m_iType As GridRangeInfoType
        Private m_iTop, m_iLeft, m_iBottom, m_iRight As Integer

        Private Sub New(ByVal iType As GridRangeInfoType, ByVal iTop As Integer, ByVal iLeft As Integer, ByVal iBottom As Integer, ByVal iRight As Integer)
            m_iType = iType
            m_iTop = Math.Min(iTop, iBottom)
            m_iBottom = Math.Max(iTop, iBottom)
            m_iLeft = Math.Min(iLeft, iRight)
            m_iRight = Math.Max(iLeft, iRight)
        End Sub

        Public Shared Function Cell(ByVal rowIndex As Integer, ByVal colIndex As Integer) As GridRangeInfo
            Return New GridRangeInfo(GridRangeInfoType.Cells, rowIndex, colIndex, rowIndex, colIndex)
        End Function

        Public Shared Function Cells(ByVal top As Integer, ByVal left As Integer, ByVal bottom As Integer, ByVal right As Integer) As GridRangeInfo
            Return New GridRangeInfo(GridRangeInfoType.Cells, top, left, bottom, right)
        End Function

        Public Shared Function Row(ByVal rowIndex As Integer) As GridRangeInfo
            Return New GridRangeInfo(GridRangeInfoType.Rows, rowIndex, 0, rowIndex, 0)
        End Function

        Public Shared Function Rows(ByVal top As Integer, ByVal bottom As Integer) As GridRangeInfo
            Return New GridRangeInfo(GridRangeInfoType.Rows, top, 0, bottom, 0)
        End Function

        Public Shared Function Col(ByVal colIndex As Integer) As GridRangeInfo
            Return New GridRangeInfo(GridRangeInfoType.Cols, 0, colIndex, 0, colIndex)
        End Function

        Public Shared Function Cols(ByVal left As Integer, ByVal right As Integer) As GridRangeInfo
            Return New GridRangeInfo(GridRangeInfoType.Cols, 0, left, 0, right)
        End Function

        Public Shared Function Table() As GridRangeInfo
            Return New GridRangeInfo(GridRangeInfoType.Table, 0, 0, 0, 0)
        End Function

        Public Shared ReadOnly Property Empty() As GridRangeInfo
            Get
                Return New GridRangeInfo(GridRangeInfoType.Empty, 0, 0, 0, 0)
            End Get
        End Property

        Public ReadOnly Property RangeType() As GridRangeInfoType
            Get
                Return m_iType
            End Get
        End Property

        Public ReadOnly Property Top() As Integer
            Get
                Return m_iTop
            End Get
        End Property

        Public ReadOnly Property Bottom() As Integer
            Get
                Return m_iBottom
            End Get
        End Property

        Public ReadOnly Property Left() As Integer
            Get
                Return m_iLeft
            End Get
        End Property

        Public ReadOnly Property Right() As Integer
            Get
                Return m_iRight
            End Get
        End Property

        Public ReadOnly Property Height() As Integer
            Get
                Return m_iBottom - m_iTop + 1
            End Get
        End Property

        Public ReadOnly Property Width() As Integer
            Get
                Return m_iRight - m_iLeft + 1
            End Get
        End Property

        Public ReadOnly Property IsRows() As Boolean
            Get
                Return m_iType = GridRangeInfoType.Rows
            End Get
        End Property

        Public ReadOnly Property IsCols() As Boolean
            Get
                Return m_iType = GridRangeInfoType.Cols
            End Get
        End Property

        Public ReadOnly Property IsCells() As Boolean
            Get
                Return m_iType = GridRangeInfoType.Cells
            End Get
        End Property

        Public ReadOnly Property IsTable() As Boolean
            Get
                Return m_iType = GridRangeInfoType.Table
            End Get
        End Property

        Public ReadOnly Property IsEmpty() As Boolean
            Get
                Return m_iType = GridRangeInfoType.Empty
            End Get
        End Property

        ''' <summary>The same range with rows, columns or table made into cells of a grid of the given size.</summary>
        Public Function ExpandRange(ByVal minRow As Integer, ByVal minCol As Integer, ByVal maxRow As Integer, ByVal maxCol As Integer) As GridRangeInfo
            Select Case m_iType
                Case GridRangeInfoType.Rows
                    Return Cells(Math.Max(m_iTop, minRow), minCol, Math.Min(m_iBottom, maxRow), maxCol)
                Case GridRangeInfoType.Cols
                    Return Cells(minRow, Math.Max(m_iLeft, minCol), maxRow, Math.Min(m_iRight, maxCol))
                Case GridRangeInfoType.Table
                    Return Cells(minRow, minCol, maxRow, maxCol)
                Case Else
                    Return Cells(Math.Max(m_iTop, minRow), Math.Max(m_iLeft, minCol), Math.Min(m_iBottom, maxRow), Math.Min(m_iRight, maxCol))
            End Select
        End Function

        Public Function Contains(ByVal rowIndex As Integer, ByVal colIndex As Integer) As Boolean
            Select Case m_iType
                Case GridRangeInfoType.Table
                    Return True
                Case GridRangeInfoType.Rows
                    Return rowIndex >= m_iTop AndAlso rowIndex <= m_iBottom
                Case GridRangeInfoType.Cols
                    Return colIndex >= m_iLeft AndAlso colIndex <= m_iRight
                Case GridRangeInfoType.Cells
                    Return rowIndex >= m_iTop AndAlso rowIndex <= m_iBottom AndAlso colIndex >= m_iLeft AndAlso colIndex <= m_iRight
            End Select
            Return False
        End Function

        ''' <summary>True when the other range lies wholly inside this one.</summary>
        Public Function Contains(ByVal range As GridRangeInfo) As Boolean
            If range Is Nothing OrElse range.IsEmpty OrElse IsEmpty Then Return False
            If IsTable Then Return True
            Select Case range.RangeType
                Case GridRangeInfoType.Table
                    Return False
                Case GridRangeInfoType.Rows
                    Return IsRows AndAlso range.Top >= m_iTop AndAlso range.Bottom <= m_iBottom
                Case GridRangeInfoType.Cols
                    Return IsCols AndAlso range.Left >= m_iLeft AndAlso range.Right <= m_iRight
                Case Else
                    Return Contains(range.Top, range.Left) AndAlso Contains(range.Bottom, range.Right)
            End Select
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim oOther As GridRangeInfo = TryCast(obj, GridRangeInfo)
            If oOther Is Nothing Then Return False
            Return oOther.m_iType = m_iType AndAlso oOther.m_iTop = m_iTop AndAlso oOther.m_iBottom = m_iBottom AndAlso oOther.m_iLeft = m_iLeft AndAlso oOther.m_iRight = m_iRight
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return (m_iTop * 397) Xor (m_iLeft * 17) Xor (m_iBottom * 31) Xor m_iRight Xor CInt(m_iType)
        End Function

        Public Overrides Function ToString() As String
            Select Case m_iType
                Case GridRangeInfoType.Rows
                    Return "R" & m_iTop & ":R" & m_iBottom
                Case GridRangeInfoType.Cols
                    Return "C" & m_iLeft & ":C" & m_iRight
                Case GridRangeInfoType.Table
                    Return "T"
                Case GridRangeInfoType.Cells
                    Return "R" & m_iTop & "C" & m_iLeft & ":R" & m_iBottom & "C" & m_iRight
            End Select
            Return "Empty"
        End Function
    End Class

    Public Class GridRangeInfoList
        Inherits System.Collections.ObjectModel.Collection(Of GridRangeInfo)

        Public Sub New()
        End Sub

        Public Function AnyRangeContains(ByVal rowIndex As Integer, ByVal colIndex As Integer) As Boolean
            For Each oRange As GridRangeInfo In Me
                If oRange.Contains(rowIndex, colIndex) Then Return True
            Next
            Return False
        End Function

        Public Function GetRowRanges() As GridRangeInfoList
            Dim oList As New GridRangeInfoList()
            For Each oRange As GridRangeInfo In Me
                If oRange.IsRows Then oList.Add(oRange)
            Next
            Return oList
        End Function
    End Class

    ''' <summary>Widths of columns or heights of rows, by index; unset entries have the default size.</summary>
    Public Class GridModelRowColSizes

        Private m_oModel As GridModel
        Private m_bCols As Boolean
        Private m_oSizes As New Dictionary(Of Integer, Integer)
        Private m_iDefaultSize As Integer

        Friend Sub New(ByVal oModel As GridModel, ByVal bCols As Boolean, ByVal iDefault As Integer)
            m_oModel = oModel
            m_bCols = bCols
            m_iDefaultSize = iDefault
        End Sub

        Default Public Property Item(ByVal index As Integer) As Integer
            Get
                Dim iSize As Integer
                If m_oSizes.TryGetValue(index, iSize) Then Return iSize
                Return m_iDefaultSize
            End Get
            Set(ByVal value As Integer)
                m_oSizes(index) = Math.Max(0, value)
                m_oModel.OnSizeChanged()
            End Set
        End Property

        Public Property DefaultSize() As Integer
            Get
                Return m_iDefaultSize
            End Get
            Set(ByVal value As Integer)
                m_iDefaultSize = value
                m_oModel.OnSizeChanged()
            End Set
        End Property

        ''' <summary>Indexes whose size was set.</summary>
        Friend ReadOnly Property Indexes() As IEnumerable(Of Integer)
            Get
                Return m_oSizes.Keys
            End Get
        End Property

        Public Sub SetSize(ByVal index As Integer, ByVal size As Integer)
            Me.Item(index) = size
        End Sub

        Public Function GetSize(ByVal index As Integer) As Integer
            Return Me.Item(index)
        End Function

        Public Sub SetRange(ByVal fromIndex As Integer, ByVal toIndex As Integer, ByVal size As Integer)
            For i As Integer = fromIndex To toIndex
                m_oSizes(i) = Math.Max(0, size)
            Next
            m_oModel.OnSizeChanged()
        End Sub

        Public Sub ResizeToFit(ByVal range As GridRangeInfo)
            ResizeToFit(range, GridResizeToFitOptions.None)
        End Sub

        ''' <summary>Sizes the columns (or rows) of the range to the widest (tallest) text in them.</summary>
        Public Sub ResizeToFit(ByVal range As GridRangeInfo, ByVal options As GridResizeToFitOptions)
            ' The options argument is ignored here. Row, column or table ranges are expanded from
            ' row and column 0, so header cells are always measured as well. Every size is
            ' replaced by the measured one, even with NoShrinkSize, which in Syncfusion keeps
            ' sizes that are already larger.
            Dim oCells As GridRangeInfo = range.ExpandRange(0, 0, m_oModel.RowCount, m_oModel.ColCount)
            Using oBitmap As New Bitmap(1, 1)
                Using g As Graphics = Graphics.FromImage(oBitmap)
                    If m_bCols Then
                        For iCol As Integer = oCells.Left To oCells.Right
                            Dim iWidth As Integer = 10
                            For iRow As Integer = oCells.Top To oCells.Bottom
                                Dim oStyle As GridStyleInfo = m_oModel.Item(iRow, iCol)
                                Dim oSize As SizeF = g.MeasureString(oStyle.FormattedText, m_oModel.ResolveFont(oStyle))
                                iWidth = Math.Max(iWidth, CInt(Math.Ceiling(oSize.Width)) + 8)
                            Next
                            m_oSizes(iCol) = iWidth
                        Next
                    Else
                        For iRow As Integer = oCells.Top To oCells.Bottom
                            Dim iHeight As Integer = 10
                            For iCol As Integer = oCells.Left To oCells.Right
                                Dim oStyle As GridStyleInfo = m_oModel.Item(iRow, iCol)
                                Dim oSize As SizeF = g.MeasureString(oStyle.FormattedText, m_oModel.ResolveFont(oStyle), Math.Max(1, m_oModel.ColWidths(iCol)))
                                iHeight = Math.Max(iHeight, CInt(Math.Ceiling(oSize.Height)) + 4)
                            Next
                            m_oSizes(iRow) = iHeight
                        Next
                    End If
                End Using
            End Using
            m_oModel.OnSizeChanged()
        End Sub
    End Class

    Public Enum GridResizeToFitOptions
        None = 0
        IncludeHeaders = 1
        NoShrinkSize = 2
        ResizeCoveredCells = 4
    End Enum

    ''' <summary>Hidden state of rows or columns, by index.</summary>
    Public Class GridModelHideRowColsIndexer

        Private m_oModel As GridModel
        Private m_oHidden As New HashSet(Of Integer)

        Friend Sub New(ByVal oModel As GridModel)
            m_oModel = oModel
        End Sub

        Default Public Property Item(ByVal index As Integer) As Boolean
            Get
                Return m_oHidden.Contains(index)
            End Get
            Set(ByVal value As Boolean)
                If value Then m_oHidden.Add(index) Else m_oHidden.Remove(index)
                m_oModel.OnSizeChanged()
            End Set
        End Property

        Public Sub SetRange(ByVal fromIndex As Integer, ByVal toIndex As Integer, ByVal hide As Boolean)
            For i As Integer = fromIndex To toIndex
                If hide Then m_oHidden.Add(i) Else m_oHidden.Remove(i)
            Next
            m_oModel.OnSizeChanged()
        End Sub

        Friend ReadOnly Property Indexes() As IEnumerable(Of Integer)
            Get
                Return m_oHidden
            End Get
        End Property
    End Class

    ''' <summary>Styles of whole rows or columns, by index (created when first asked for).</summary>
    Public Class GridModelRowColStyles

        Private m_oModel As GridModel
        Private m_oStyles As New Dictionary(Of Integer, GridStyleInfo)

        Friend Sub New(ByVal oModel As GridModel)
            m_oModel = oModel
        End Sub

        Default Public Property Item(ByVal index As Integer) As GridStyleInfo
            Get
                Dim oStyle As GridStyleInfo = Nothing
                If Not m_oStyles.TryGetValue(index, oStyle) Then
                    oStyle = New GridStyleInfo()
                    oStyle.Model = m_oModel
                    oStyle.WriteBack = AddressOf ChangedValue
                    m_oStyles(index) = oStyle
                End If
                Return oStyle
            End Get
            Set(ByVal value As GridStyleInfo)
                Dim oStyle As New GridStyleInfo(value)
                oStyle.Model = m_oModel
                oStyle.WriteBack = AddressOf ChangedValue
                m_oStyles(index) = oStyle
                m_oModel.OnChanged()
            End Set
        End Property

        Friend Function TryGet(ByVal index As Integer) As GridStyleInfo
            Dim oStyle As GridStyleInfo = Nothing
            m_oStyles.TryGetValue(index, oStyle)
            Return oStyle
        End Function

        Private Sub ChangedValue(ByVal sName As String, ByVal oValue As Object)
            m_oModel.OnChanged()
        End Sub
    End Class

    ''' <summary>Count of header rows (or columns) and frozen rows.</summary>
    Public Class GridModelRowColOperations

        Private m_oModel As GridModel
        Private m_iHeaderCount As Integer
        Private m_iFrozenCount As Integer

        Friend Sub New(ByVal oModel As GridModel)
            m_oModel = oModel
        End Sub

        ''' <summary>Index of the last header row (0 = one header row).</summary>
        Public Property HeaderCount() As Integer
            Get
                Return m_iHeaderCount
            End Get
            Set(ByVal value As Integer)
                m_iHeaderCount = value
                m_oModel.OnChanged()
            End Set
        End Property

        Public Property FrozenCount() As Integer
            Get
                Return m_iFrozenCount
            End Get
            Set(ByVal value As Integer)
                m_iFrozenCount = value
                m_oModel.OnChanged()
            End Set
        End Property
    End Class

    Public Class GridModelProperties

        Private m_oModel As GridModel
        Private m_oBackgroundColor As Color = SystemColors.AppWorkspace
        Private m_bDisplayHorzLines As Boolean = True
        Private m_bDisplayVertLines As Boolean = True
        Private m_bRowHeaders As Boolean = True
        Private m_bColHeaders As Boolean = True
        Private m_bMarkColHeader As Boolean
        Private m_bMarkRowHeader As Boolean = True
        Private m_oGridLineColor As Color = SystemColors.ControlDark

        Friend Sub New(ByVal oModel As GridModel)
            m_oModel = oModel
        End Sub

        Public Property BackgroundColor() As Color
            Get
                Return m_oBackgroundColor
            End Get
            Set(ByVal value As Color)
                m_oBackgroundColor = value
                m_oModel.OnChanged()
            End Set
        End Property

        Public Property DisplayHorzLines() As Boolean
            Get
                Return m_bDisplayHorzLines
            End Get
            Set(ByVal value As Boolean)
                m_bDisplayHorzLines = value
                m_oModel.OnChanged()
            End Set
        End Property

        Public Property DisplayVertLines() As Boolean
            Get
                Return m_bDisplayVertLines
            End Get
            Set(ByVal value As Boolean)
                m_bDisplayVertLines = value
                m_oModel.OnChanged()
            End Set
        End Property

        Public Property RowHeaders() As Boolean
            Get
                Return m_bRowHeaders
            End Get
            Set(ByVal value As Boolean)
                m_bRowHeaders = value
                m_oModel.OnSizeChanged()
            End Set
        End Property

        Public Property ColHeaders() As Boolean
            Get
                Return m_bColHeaders
            End Get
            Set(ByVal value As Boolean)
                m_bColHeaders = value
                m_oModel.OnSizeChanged()
            End Set
        End Property

        Public Property MarkColHeader() As Boolean
            Get
                Return m_bMarkColHeader
            End Get
            Set(ByVal value As Boolean)
                m_bMarkColHeader = value
            End Set
        End Property

        Public Property MarkRowHeader() As Boolean
            Get
                Return m_bMarkRowHeader
            End Get
            Set(ByVal value As Boolean)
                m_bMarkRowHeader = value
            End Set
        End Property

        Public Property GridLineColor() As Color
            Get
                Return m_oGridLineColor
            End Get
            Set(ByVal value As Color)
                m_oGridLineColor = value
                m_oModel.OnChanged()
            End Set
        End Property
    End Class

    ''' <summary>Copies cells to delimited text and pastes delimited text into cells.</summary>
    Public Class GridModelTextDataExchange

        Private m_oModel As GridModel
        Private m_sExportTabDelim As String = ControlChars.Tab
        Private m_sImportTabDelim As String = ControlChars.Tab

        Friend Sub New(ByVal oModel As GridModel)
            m_oModel = oModel
        End Sub

        Public Property ExportTabDelim() As String
            Get
                Return m_sExportTabDelim
            End Get
            Set(ByVal value As String)
                m_sExportTabDelim = value
            End Set
        End Property

        Public Property ImportTabDelim() As String
            Get
                Return m_sImportTabDelim
            End Get
            Set(ByVal value As String)
                m_sImportTabDelim = value
            End Set
        End Property

        ''' <summary>Writes the cells of the ranges as lines of delimited text; returns False when there is nothing to copy.</summary>
        Public Function CopyTextToBuffer(ByRef buffer As String, ByVal rangeList As GridRangeInfoList, ByRef nRows As Integer, ByRef nCols As Integer) As Boolean
            Dim oText As New System.Text.StringBuilder()
            nRows = 0
            nCols = 0
            If rangeList Is Nothing OrElse rangeList.Count = 0 Then
                buffer = ""
                Return False
            End If
            For Each oRange As GridRangeInfo In rangeList
                Dim oCells As GridRangeInfo = oRange.ExpandRange(0, 0, m_oModel.RowCount, m_oModel.ColCount)
                For iRow As Integer = oCells.Top To oCells.Bottom
                    For iCol As Integer = oCells.Left To oCells.Right
                        If iCol > oCells.Left Then oText.Append(m_sExportTabDelim)
                        oText.Append(m_oModel.Item(iRow, iCol).FormattedText)
                    Next
                    oText.Append(ControlChars.CrLf)
                    nRows += 1
                Next
                nCols = Math.Max(nCols, oCells.Width)
            Next
            buffer = oText.ToString()
            Return nRows > 0
        End Function

        ''' <summary>Splits the text into lines and cells and stores them from the range's top-left cell on, growing the grid when needed.</summary>
        Public Function PasteTextFromBuffer(ByVal psBuffer As String, ByVal range As GridRangeInfo, ByVal pasteOptions As Integer) As Boolean
            If psBuffer Is Nothing Then Return False
            Dim sLines() As String = psBuffer.Replace(ControlChars.CrLf, ControlChars.Lf).Split(ControlChars.Lf)
            Dim iLineCount As Integer = sLines.Length
            If iLineCount > 0 AndAlso sLines(iLineCount - 1) = "" Then iLineCount -= 1
            If iLineCount = 0 Then Return False
            Dim iTop As Integer = Math.Max(range.Top, 0)
            Dim iLeft As Integer = Math.Max(range.Left, 0)
            m_oModel.BeginUpdate()
            Try
                For iLine As Integer = 0 To iLineCount - 1
                    Dim sCells() As String = sLines(iLine).Split(New String() {m_sImportTabDelim}, StringSplitOptions.None)
                    Dim iRow As Integer = iTop + iLine
                    If iRow > m_oModel.RowCount Then m_oModel.RowCount = iRow
                    If iLeft + sCells.Length - 1 > m_oModel.ColCount Then m_oModel.ColCount = iLeft + sCells.Length - 1
                    For iCell As Integer = 0 To sCells.Length - 1
                        m_oModel.Item(iRow, iLeft + iCell).Text = sCells(iCell)
                    Next
                Next
            Finally
                m_oModel.EndUpdate()
            End Try
            Return True
        End Function
    End Class

    ''' <summary>The cell models by cell type name; unknown names fall back to a text box model.</summary>
    Public Class GridCellModelCollection

        Private m_oModel As GridModel
        Private m_oModels As New Dictionary(Of String, GridCellModelBase)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal oModel As GridModel)
            m_oModel = oModel
        End Sub

        Public Sub Add(ByVal name As String, ByVal cellModel As GridCellModelBase)
            m_oModels(name) = cellModel
        End Sub

        Public Function Contains(ByVal name As String) As Boolean
            Return m_oModels.ContainsKey(name)
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As GridCellModelBase
            Get
                Dim oCellModel As GridCellModelBase = Nothing
                If name Is Nothing OrElse name = "" Then name = "TextBox"
                If Not m_oModels.TryGetValue(name, oCellModel) Then
                    oCellModel = CreateStandardModel(name)
                    m_oModels(name) = oCellModel
                End If
                Return oCellModel
            End Get
        End Property

        ''' <summary>
        ''' The model a cell type name stands for, by what the name says: lists (combo, drop down, choice),
        ''' check boxes (check, boolean, logical), buttons, not editable cells (header, label, static,
        ''' read-only, image, icon, hidden, link) and otherwise a text box.
        ''' </summary>
        Private Function CreateStandardModel(ByVal sName As String) As GridCellModelBase
            Dim sLower As String = sName.ToLowerInvariant()
            ' Names not registered with Add are guessed here from the substrings they contain,
            ' checked in this order, so a name such as CheckComboBox becomes a combo box.
            ' Syncfusion does no such guessing and knows cell types only by their registered
            ' names.
            If ContainsAny(sLower, "combo", "dropdown", "choicelist", "gridlistcontrol") Then Return New GridComboBoxCellModel(m_oModel)
            If ContainsAny(sLower, "check", "bool", "logical") Then Return New GridCheckBoxCellModel(m_oModel)
            If ContainsAny(sLower, "button", "toggle") Then Return New GridPushButtonCellModel(m_oModel)
            If ContainsAny(sLower, "header", "label", "static", "readonly", "imag", "icon", "hid", "link") Then Return New GridStaticCellModel(m_oModel)
            Return New GridTextBoxCellModel(m_oModel)
        End Function

        Private Shared Function ContainsAny(ByVal sText As String, ByVal ParamArray sParts() As String) As Boolean
            For Each sPart As String In sParts
                If sText.Contains(sPart) Then Return True
            Next
            Return False
        End Function
    End Class

    ''' <summary>
    ''' The data of a grid: counts, stored cell styles, row/column styles and sizes. A data bound grid's model
    ''' takes its counts and values from the grid's binder.
    ''' </summary>
    Public Class GridModel

        Private m_iRowCount As Integer
        Private m_iColCount As Integer
        Private m_oCells As New Dictionary(Of Long, GridStyleInfo)
        Private m_oColStyles As GridModelRowColStyles
        Private m_oRowStyles As GridModelRowColStyles
        Private m_oColWidths As GridModelRowColSizes
        Private m_oRowHeights As GridModelRowColSizes
        Private m_oHideCols As GridModelHideRowColsIndexer
        Private m_oHideRows As GridModelHideRowColsIndexer
        Private m_oRows As GridModelRowColOperations
        Private m_oCols As GridModelRowColOperations
        Private m_oProperties As GridModelProperties
        Private m_oBaseStylesMap As GridBaseStylesMap
        Private m_oTableStyle As GridStyleInfo
        Private m_bReadOnly As Boolean
        Private m_bNumberedRowHeaders As Boolean = True
        Private m_bNumberedColHeaders As Boolean = True
        Private m_oCellModels As GridCellModelCollection
        Private m_oTextDataExchange As GridModelTextDataExchange
        Private m_iUpdate As Integer
        Friend Grid As GridControlBase
        Friend Binder As GridDataBinder

        Public Sub New()
            m_iRowCount = 10
            m_iColCount = 5
            InitParts()
        End Sub

        Private Sub InitParts()
            m_oColStyles = New GridModelRowColStyles(Me)
            m_oRowStyles = New GridModelRowColStyles(Me)
            m_oColWidths = New GridModelRowColSizes(Me, True, 65)
            m_oRowHeights = New GridModelRowColSizes(Me, False, 19)
            m_oHideCols = New GridModelHideRowColsIndexer(Me)
            m_oHideRows = New GridModelHideRowColsIndexer(Me)
            m_oRows = New GridModelRowColOperations(Me)
            m_oCols = New GridModelRowColOperations(Me)
            m_oProperties = New GridModelProperties(Me)
            m_oBaseStylesMap = New GridBaseStylesMap()
            m_oTableStyle = New GridStyleInfo()
            m_oTableStyle.Model = Me
            m_oTableStyle.WriteBack = AddressOf StyleChanged
        End Sub

        Private Sub StyleChanged(ByVal sName As String, ByVal oValue As Object)
            OnChanged()
        End Sub

#Region " Counts "

        ''' <summary>Index of the last row; row 0 is the column header row.</summary>
        Public Property RowCount() As Integer
            Get
                If Binder IsNot Nothing AndAlso Binder.IsBound Then Return Binder.GridRowCount
                Return m_iRowCount
            End Get
            Set(ByVal value As Integer)
                If Binder IsNot Nothing AndAlso Binder.IsBound Then Return
                m_iRowCount = Math.Max(0, value)
                OnSizeChanged()
            End Set
        End Property

        ''' <summary>Index of the last column; column 0 is the row header column.</summary>
        Public Property ColCount() As Integer
            Get
                If Binder IsNot Nothing AndAlso Binder.IsBound Then Return Binder.InternalColumns.Count
                Return m_iColCount
            End Get
            Set(ByVal value As Integer)
                If Binder IsNot Nothing AndAlso Binder.IsBound Then Return
                m_iColCount = Math.Max(0, value)
                OnSizeChanged()
            End Set
        End Property

        Public ReadOnly Property GridCellsRange() As GridRangeInfo
            Get
                Return GridRangeInfo.Cells(0, 0, RowCount, ColCount)
            End Get
        End Property

        Public Property NumberedRowHeaders() As Boolean
            Get
                Return m_bNumberedRowHeaders
            End Get
            Set(ByVal value As Boolean)
                m_bNumberedRowHeaders = value
                OnChanged()
            End Set
        End Property

        Public Property NumberedColHeaders() As Boolean
            Get
                Return m_bNumberedColHeaders
            End Get
            Set(ByVal value As Boolean)
                m_bNumberedColHeaders = value
                OnChanged()
            End Set
        End Property

#End Region

#Region " Parts "

        Public ReadOnly Property ColStyles() As GridModelRowColStyles
            Get
                Return m_oColStyles
            End Get
        End Property

        Public ReadOnly Property RowStyles() As GridModelRowColStyles
            Get
                Return m_oRowStyles
            End Get
        End Property

        Public ReadOnly Property ColWidths() As GridModelRowColSizes
            Get
                Return m_oColWidths
            End Get
        End Property

        Public ReadOnly Property RowHeights() As GridModelRowColSizes
            Get
                Return m_oRowHeights
            End Get
        End Property

        Public ReadOnly Property HideCols() As GridModelHideRowColsIndexer
            Get
                Return m_oHideCols
            End Get
        End Property

        Public ReadOnly Property HideRows() As GridModelHideRowColsIndexer
            Get
                Return m_oHideRows
            End Get
        End Property

        Public ReadOnly Property Rows() As GridModelRowColOperations
            Get
                Return m_oRows
            End Get
        End Property

        Public ReadOnly Property Cols() As GridModelRowColOperations
            Get
                Return m_oCols
            End Get
        End Property

        Public ReadOnly Property Properties() As GridModelProperties
            Get
                Return m_oProperties
            End Get
        End Property

        Public ReadOnly Property BaseStylesMap() As GridBaseStylesMap
            Get
                Return m_oBaseStylesMap
            End Get
        End Property

        Public Property TableStyle() As GridStyleInfo
            Get
                Return m_oTableStyle
            End Get
            Set(ByVal value As GridStyleInfo)
                m_oTableStyle = New GridStyleInfo(value)
                m_oTableStyle.Model = Me
                m_oTableStyle.WriteBack = AddressOf StyleChanged
                OnChanged()
            End Set
        End Property

        Public Property [ReadOnly]() As Boolean
            Get
                Return m_bReadOnly
            End Get
            Set(ByVal value As Boolean)
                m_bReadOnly = value
                OnChanged()
            End Set
        End Property

        Public ReadOnly Property CellModels() As GridCellModelCollection
            Get
                If m_oCellModels Is Nothing Then m_oCellModels = New GridCellModelCollection(Me)
                Return m_oCellModels
            End Get
        End Property

        Public ReadOnly Property TextDataExchange() As GridModelTextDataExchange
            Get
                If m_oTextDataExchange Is Nothing Then m_oTextDataExchange = New GridModelTextDataExchange(Me)
                Return m_oTextDataExchange
            End Get
        End Property

#End Region

#Region " Cells "

        Private Shared Function Key(ByVal iRow As Integer, ByVal iCol As Integer) As Long
            Return (CLng(iRow) << 32) Or (CLng(iCol) And &HFFFFFFFFL)
        End Function

        ''' <summary>
        ''' The style of a cell as the grid shows it: base styles, table style, column and row styles, the
        ''' cell's own values and (bound grids) the record value. Values set on it are stored in the cell.
        ''' </summary>
        Default Public Property Item(ByVal rowIndex As Integer, ByVal colIndex As Integer) As GridStyleInfo
            Get
                Return GetCellStyle(rowIndex, colIndex, True)
            End Get
            Set(ByVal value As GridStyleInfo)
                If value Is Nothing Then
                    m_oCells.Remove(Key(rowIndex, colIndex))
                Else
                    Dim oTarget As GridStyleInfo = GetCellStyle(rowIndex, colIndex, True)
                    For Each sKey As String In New List(Of String)(value.Keys)
                        oTarget.SetValue(sKey, value.GetValue(sKey))
                    Next
                End If
                OnCellChanged(rowIndex, colIndex)
            End Set
        End Property

        Friend Function GetStoredCell(ByVal iRow As Integer, ByVal iCol As Integer, ByVal bCreate As Boolean) As GridStyleInfo
            Dim oStyle As GridStyleInfo = Nothing
            If Not m_oCells.TryGetValue(Key(iRow, iCol), oStyle) AndAlso bCreate Then
                oStyle = New GridStyleInfo()
                oStyle.Model = Me
                m_oCells(Key(iRow, iCol)) = oStyle
            End If
            Return oStyle
        End Function

        Friend Function IsHeaderCell(ByVal iRow As Integer, ByVal iCol As Integer) As Boolean
            Return iRow <= m_oRows.HeaderCount OrElse iCol <= m_oCols.HeaderCount
        End Function

        Friend Function GetCellStyle(ByVal iRow As Integer, ByVal iCol As Integer, ByVal bQuery As Boolean) As GridStyleInfo
            Dim oStyle As New GridStyleInfo()
            oStyle.Model = Me
            oStyle.ModifyStyle(m_oBaseStylesMap.Item("Standard").StyleInfo, Syncfusion.Styles.StyleModifyType.Override)
            oStyle.ModifyStyle(m_oTableStyle, Syncfusion.Styles.StyleModifyType.Override)
            If IsHeaderCell(iRow, iCol) Then
                Dim sBase As String = "Header"
                If iRow <= m_oRows.HeaderCount AndAlso iCol > m_oCols.HeaderCount Then
                    sBase = "Column Header"
                ElseIf iCol <= m_oCols.HeaderCount AndAlso iRow > m_oRows.HeaderCount Then
                    sBase = "Row Header"
                End If
                Dim oBase As GridBaseStyle = m_oBaseStylesMap.Item(sBase)
                If oBase IsNot Nothing Then
                    oBase.StyleInfo.Model = Me
                    oStyle.ModifyStyle(oBase.StyleInfo, Syncfusion.Styles.StyleModifyType.Override)
                End If
                If iRow > m_oRows.HeaderCount Then oStyle.ModifyStyle(m_oRowStyles.TryGet(iRow), Syncfusion.Styles.StyleModifyType.Override)
            Else
                oStyle.ModifyStyle(m_oColStyles.TryGet(iCol), Syncfusion.Styles.StyleModifyType.Override)
                If Binder IsNot Nothing AndAlso Binder.IsBound Then
                    Dim oColumn As GridBoundColumn = Binder.ColumnAt(iCol)
                    If oColumn IsNot Nothing Then
                        oColumn.StyleInfo.Model = Me
                        oStyle.ModifyStyle(oColumn.StyleInfo, Syncfusion.Styles.StyleModifyType.Override)
                    End If
                End If
                oStyle.ModifyStyle(m_oRowStyles.TryGet(iRow), Syncfusion.Styles.StyleModifyType.Override)
            End If
            oStyle.ModifyStyle(GetStoredCell(iRow, iCol, False), Syncfusion.Styles.StyleModifyType.Override)

            If Binder IsNot Nothing AndAlso Binder.IsBound Then
                Binder.FillCellValue(iRow, iCol, oStyle)
            ElseIf Not oStyle.HasValue("CellValue") AndAlso IsHeaderCell(iRow, iCol) Then
                If iRow = 0 AndAlso iCol > 0 AndAlso m_bNumberedColHeaders Then
                    oStyle.CellValue = ColumnLetters(iCol)
                ElseIf iCol = 0 AndAlso iRow > 0 AndAlso m_bNumberedRowHeaders Then
                    oStyle.CellValue = iRow.ToString()
                End If
            End If

            If bQuery AndAlso Grid IsNot Nothing Then Grid.RaiseQueryCellInfo(iRow, iCol, oStyle)
            Dim iR As Integer = iRow
            Dim iC As Integer = iCol
            oStyle.WriteBack = Sub(sName As String, oValue As Object) StoreCellValue(iR, iC, sName, oValue)
            Return oStyle
        End Function

        Private Shared Function ColumnLetters(ByVal iCol As Integer) As String
            Dim sText As String = ""
            Dim i As Integer = iCol
            While i > 0
                Dim iRest As Integer = (i - 1) Mod 26
                sText = ChrW(AscW("A"c) + iRest) & sText
                i = (i - 1) \ 26
            End While
            Return sText
        End Function

        ''' <summary>Stores one value set on a cell style: record values go to the bound data, the rest to the cell.</summary>
        Friend Sub StoreCellValue(ByVal iRow As Integer, ByVal iCol As Integer, ByVal sName As String, ByVal oValue As Object)
            If sName = "CellValue" AndAlso Binder IsNot Nothing AndAlso Binder.IsBound Then
                Binder.StoreCellValue(iRow, iCol, oValue)
            Else
                GetStoredCell(iRow, iCol, True).SetValue(sName, oValue)
            End If
            OnCellChanged(iRow, iCol)
        End Sub

        ''' <summary>Removes the stored values of the cells in the range.</summary>
        Public Sub ClearCells(ByVal range As GridRangeInfo, ByVal clearStyle As Boolean)
            Dim oCells As GridRangeInfo = range.ExpandRange(0, 0, RowCount, ColCount)
            For iRow As Integer = oCells.Top To oCells.Bottom
                For iCol As Integer = oCells.Left To oCells.Right
                    Dim oStyle As GridStyleInfo = GetStoredCell(iRow, iCol, False)
                    If oStyle Is Nothing Then Continue For
                    If clearStyle Then m_oCells.Remove(Key(iRow, iCol)) Else oStyle.ResetValue("CellValue")
                Next
            Next
            OnChanged()
        End Sub

        ''' <summary>The font a style asks for.</summary>
        Friend Function ResolveFont(ByVal oStyle As GridStyleInfo) As Font
            If oStyle.HasFont Then Return oStyle.Font.GdipFont
            If Grid IsNot Nothing Then Return Grid.Font
            Return Control.DefaultFont
        End Function

#End Region

#Region " Updates "

        Public Sub BeginUpdate()
            m_iUpdate += 1
        End Sub

        Public Sub BeginUpdate(ByVal options As Syncfusion.Windows.Forms.BeginUpdateOptions)
            BeginUpdate()
        End Sub

        Public Sub EndUpdate()
            If m_iUpdate > 0 Then m_iUpdate -= 1
            If m_iUpdate = 0 Then OnSizeChanged()
        End Sub

        Public Sub EndUpdate(ByVal update As Boolean)
            EndUpdate()
        End Sub

        Friend ReadOnly Property IsLocked() As Boolean
            Get
                Return m_iUpdate > 0
            End Get
        End Property

        Friend Sub OnChanged()
            If m_iUpdate = 0 AndAlso Grid IsNot Nothing Then Grid.InvalidateView()
        End Sub

        Friend Sub OnCellChanged(ByVal iRow As Integer, ByVal iCol As Integer)
            If m_iUpdate = 0 AndAlso Grid IsNot Nothing Then Grid.InvalidateCellView(iRow, iCol)
        End Sub

        Friend Sub OnSizeChanged()
            If m_iUpdate = 0 AndAlso Grid IsNot Nothing Then Grid.SyncView()
        End Sub

#End Region

#Region " Persistence "

        ''' <summary>
        ''' Loads a model saved with SaveSoap: an XML document with the counts, the column widths and each
        ''' stored cell's text, cell type, format and flags.
        ''' </summary>
        Public Shared Function LoadSoap(ByVal fileName As String) As GridModel
            ' Reads only the plain XML that SaveSoap below writes, taking each value from a named
            ' attribute. Syncfusion's LoadSoap instead deserializes a whole model that was saved
            ' in SOAP format.
            Dim oDoc As New Xml.XmlDocument()
            oDoc.Load(fileName)
            Dim oRoot As Xml.XmlElement = oDoc.DocumentElement
            Dim oModel As New GridModel()
            oModel.m_iRowCount = Integer.Parse(oRoot.GetAttribute("RowCount"), CultureInfo.InvariantCulture)
            oModel.m_iColCount = Integer.Parse(oRoot.GetAttribute("ColCount"), CultureInfo.InvariantCulture)
            For Each oWidth As Xml.XmlElement In oRoot.SelectNodes("ColWidth")
                oModel.m_oColWidths.Item(Integer.Parse(oWidth.GetAttribute("Col"), CultureInfo.InvariantCulture)) = Integer.Parse(oWidth.GetAttribute("Width"), CultureInfo.InvariantCulture)
            Next
            For Each oCell As Xml.XmlElement In oRoot.SelectNodes("Cell")
                Dim oStyle As GridStyleInfo = oModel.GetStoredCell(Integer.Parse(oCell.GetAttribute("Row"), CultureInfo.InvariantCulture), Integer.Parse(oCell.GetAttribute("Col"), CultureInfo.InvariantCulture), True)
                If oCell.HasAttribute("Text") Then oStyle.CellValue = oCell.GetAttribute("Text")
                If oCell.HasAttribute("CellType") Then oStyle.CellType = oCell.GetAttribute("CellType")
                If oCell.HasAttribute("Format") Then oStyle.Format = oCell.GetAttribute("Format")
                If oCell.HasAttribute("ReadOnly") Then oStyle.ReadOnly = Boolean.Parse(oCell.GetAttribute("ReadOnly"))
                If oCell.HasAttribute("Enabled") Then oStyle.Enabled = Boolean.Parse(oCell.GetAttribute("Enabled"))
            Next
            Return oModel
        End Function

        ''' <summary>
        ''' Writes the counts, a width for each column from 0 through ColCount and, for each stored
        ''' cell, only its text, cell type, format, read-only and enabled values. Row heights,
        ''' hidden rows and columns, and row, column, table and base styles are not saved, whereas
        ''' Syncfusion's SaveSoap serializes the whole model with a SOAP formatter.
        ''' </summary>
        Public Sub SaveSoap(ByVal fileName As String)
            Dim oDoc As New Xml.XmlDocument()
            Dim oRoot As Xml.XmlElement = oDoc.CreateElement("GridModel")
            oDoc.AppendChild(oRoot)
            oRoot.SetAttribute("RowCount", RowCount.ToString(CultureInfo.InvariantCulture))
            oRoot.SetAttribute("ColCount", ColCount.ToString(CultureInfo.InvariantCulture))
            For iCol As Integer = 0 To ColCount
                Dim oWidth As Xml.XmlElement = oDoc.CreateElement("ColWidth")
                oWidth.SetAttribute("Col", iCol.ToString(CultureInfo.InvariantCulture))
                oWidth.SetAttribute("Width", m_oColWidths.Item(iCol).ToString(CultureInfo.InvariantCulture))
                oRoot.AppendChild(oWidth)
            Next
            For Each oPair As KeyValuePair(Of Long, GridStyleInfo) In m_oCells
                Dim oCell As Xml.XmlElement = oDoc.CreateElement("Cell")
                oCell.SetAttribute("Row", CInt(oPair.Key >> 32).ToString(CultureInfo.InvariantCulture))
                oCell.SetAttribute("Col", CInt(oPair.Key And &H7FFFFFFFL).ToString(CultureInfo.InvariantCulture))
                If oPair.Value.HasValue("CellValue") Then oCell.SetAttribute("Text", oPair.Value.Text)
                If oPair.Value.HasValue("CellType") Then oCell.SetAttribute("CellType", oPair.Value.CellType)
                If oPair.Value.HasValue("Format") Then oCell.SetAttribute("Format", oPair.Value.Format)
                If oPair.Value.HasValue("ReadOnly") Then oCell.SetAttribute("ReadOnly", oPair.Value.ReadOnly.ToString())
                If oPair.Value.HasValue("Enabled") Then oCell.SetAttribute("Enabled", oPair.Value.Enabled.ToString())
                oRoot.AppendChild(oCell)
            Next
            oDoc.Save(fileName)
        End Sub

#End Region

    End Class

End Namespace
