' Stand-in for Syncfusion's controls (Syncfusion.Windows.Forms.Grid): the data bound grid. The binder maps grid
' row r (r >= 1) to record r-1 of the bound list (a DataTable's default view, a DataView, a DataSet table or
' any IList) and grid column c (c >= 1) to bound column c-1; row 0 shows the column header texts.
Imports System.ComponentModel
Imports System.Globalization

Namespace Syncfusion.Windows.Forms.Grid

    ''' <summary>A column of a data bound grid: the field it shows, its header text and its style.</summary>
    Public Class GridBoundColumn
        Inherits System.ComponentModel.Component

        Private m_sMappingName As String = ""
        Private m_sHeaderText As String
        Private m_oStyleInfo As New GridStyleInfo()
        Private m_sName As String = ""
        Friend Owner As GridBoundColumnsCollection

        Public Sub New()
            m_oStyleInfo.WriteBack = AddressOf StyleChanged
        End Sub

        Public Sub New(ByVal mappingName As String)
            Me.New()
            m_sMappingName = mappingName
        End Sub

        Public Sub New(ByVal mappingName As String, ByVal headerText As String)
            Me.New(mappingName)
            m_sHeaderText = headerText
        End Sub

        Private Sub StyleChanged(ByVal sName As String, ByVal oValue As Object)
            If Owner IsNot Nothing Then Owner.OnChanged(False)
        End Sub

        Public Property MappingName() As String
            Get
                Return m_sMappingName
            End Get
            Set(ByVal value As String)
                m_sMappingName = value
                If Owner IsNot Nothing Then Owner.OnChanged(True)
            End Set
        End Property

        ''' <summary>Header text; the mapping name when none is set.</summary>
        Public Property HeaderText() As String
            Get
                If m_sHeaderText Is Nothing Then Return m_sMappingName
                Return m_sHeaderText
            End Get
            Set(ByVal value As String)
                m_sHeaderText = value
                If Owner IsNot Nothing Then Owner.OnChanged(False)
            End Set
        End Property

        Public Property Name() As String
            Get
                Return m_sName
            End Get
            Set(ByVal value As String)
                m_sName = value
            End Set
        End Property

        Public Property StyleInfo() As GridStyleInfo
            Get
                Return m_oStyleInfo
            End Get
            Set(ByVal value As GridStyleInfo)
                m_oStyleInfo = New GridStyleInfo(value)
                m_oStyleInfo.WriteBack = AddressOf StyleChanged
                If Owner IsNot Nothing Then Owner.OnChanged(False)
            End Set
        End Property

        Public Property [ReadOnly]() As Boolean
            Get
                Return m_oStyleInfo.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                m_oStyleInfo.ReadOnly = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return m_sMappingName
        End Function
    End Class

    Public Class GridBoundColumnsCollection
        Inherits System.Windows.Forms.BaseCollection
        Implements IList

        Private m_oGrid As GridDataBoundGrid
        Private m_oList As New ArrayList()

        Friend Sub New(ByVal oGrid As GridDataBoundGrid)
            m_oGrid = oGrid
        End Sub

        Protected Overrides ReadOnly Property List() As ArrayList
            Get
                Return m_oList
            End Get
        End Property

        Friend Sub OnChanged(ByVal bStructure As Boolean)
            If m_oGrid Is Nothing Then Return
            If bStructure Then m_oGrid.Binder.OnColumnsChanged() Else m_oGrid.Model.OnChanged()
        End Sub

        Default Public Property Item(ByVal index As Integer) As GridBoundColumn
            Get
                Return CType(m_oList(index), GridBoundColumn)
            End Get
            Set(ByVal value As GridBoundColumn)
                m_oList(index) = value
                value.Owner = Me
                OnChanged(True)
            End Set
        End Property

        Default Public ReadOnly Property Item(ByVal mappingName As String) As GridBoundColumn
            Get
                Dim i As Integer = IndexOf(mappingName)
                If i < 0 Then Return Nothing
                Return Me.Item(i)
            End Get
        End Property

        Public Function Add(ByVal column As GridBoundColumn) As Integer
            Dim i As Integer = m_oList.Add(column)
            column.Owner = Me
            OnChanged(True)
            Return i
        End Function

        Public Sub AddRange(ByVal columns As GridBoundColumn())
            For Each oColumn As GridBoundColumn In columns
                m_oList.Add(oColumn)
                oColumn.Owner = Me
            Next
            OnChanged(True)
        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal column As GridBoundColumn)
            m_oList.Insert(index, column)
            column.Owner = Me
            OnChanged(True)
        End Sub

        Public Sub Remove(ByVal column As GridBoundColumn)
            m_oList.Remove(column)
            column.Owner = Nothing
            OnChanged(True)
        End Sub

        Public Sub RemoveAt(ByVal index As Integer)
            Me.Item(index).Owner = Nothing
            m_oList.RemoveAt(index)
            OnChanged(True)
        End Sub

        Public Sub Clear()
            For Each oColumn As GridBoundColumn In m_oList
                oColumn.Owner = Nothing
            Next
            m_oList.Clear()
            OnChanged(True)
        End Sub

        Public Function IndexOf(ByVal column As GridBoundColumn) As Integer
            Return m_oList.IndexOf(column)
        End Function

        Public Function IndexOf(ByVal mappingName As String) As Integer
            For i As Integer = 0 To m_oList.Count - 1
                If String.Equals(Me.Item(i).MappingName, mappingName, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Public Function Contains(ByVal column As GridBoundColumn) As Boolean
            Return m_oList.Contains(column)
        End Function

        Public Function Contains(ByVal mappingName As String) As Boolean
            Return IndexOf(mappingName) >= 0
        End Function

#Region " IList "

        Private Property IList_Item(ByVal index As Integer) As Object Implements IList.Item
            Get
                Return m_oList(index)
            End Get
            Set(ByVal value As Object)
                Me.Item(index) = CType(value, GridBoundColumn)
            End Set
        End Property

        Private Function IList_Add(ByVal value As Object) As Integer Implements IList.Add
            Return Add(CType(value, GridBoundColumn))
        End Function

        Private Sub IList_Clear() Implements IList.Clear
            Clear()
        End Sub

        Private Function IList_Contains(ByVal value As Object) As Boolean Implements IList.Contains
            Return m_oList.Contains(value)
        End Function

        Private Function IList_IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
            Return m_oList.IndexOf(value)
        End Function

        Private Sub IList_Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
            Insert(index, CType(value, GridBoundColumn))
        End Sub

        Private Sub IList_Remove(ByVal value As Object) Implements IList.Remove
            Remove(CType(value, GridBoundColumn))
        End Sub

        Private Sub IList_RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
            RemoveAt(index)
        End Sub

        Private ReadOnly Property IList_IsFixedSize() As Boolean Implements IList.IsFixedSize
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property IList_IsReadOnly() As Boolean Implements IList.IsReadOnly
            Get
                Return False
            End Get
        End Property

#End Region
    End Class

    ''' <summary>Connects a data bound grid to its list: records, columns, reading and writing field values.</summary>
    Public Class GridDataBinder

        Private m_oGrid As GridDataBoundGrid
        Private m_oDataSource As Object
        Private m_sDataMember As String = ""
        Private m_oList As IList
        Private m_oBindingList As IBindingList
        Private m_oProperties As PropertyDescriptorCollection
        Private m_oAutoColumns As GridBoundColumnsCollection
        Private m_sSortColumn As String
        Private m_bSortDescending As Boolean
        Private m_oPendingRecord As DataRowView

        Friend Sub New(ByVal oGrid As GridDataBoundGrid)
            m_oGrid = oGrid
            m_oAutoColumns = New GridBoundColumnsCollection(Nothing)
        End Sub

        ''' <summary>The bound source; for a DataSet with a DataMember, the member table.</summary>
        Public Property DataSource() As Object
            Get
                Dim oSet As DataSet = TryCast(m_oDataSource, DataSet)
                If oSet IsNot Nothing AndAlso m_sDataMember <> "" AndAlso oSet.Tables.Contains(m_sDataMember) Then Return oSet.Tables(m_sDataMember)
                Return m_oDataSource
            End Get
            Set(ByVal value As Object)
                m_oGrid.DataSource = value
            End Set
        End Property

        Public Property DataMember() As String
            Get
                Return m_sDataMember
            End Get
            Set(ByVal value As String)
                m_oGrid.DataMember = value
            End Set
        End Property

        ''' <summary>The list the grid shows (what DataSource/DataMember resolve to).</summary>
        Public ReadOnly Property List() As IList
            Get
                Return m_oList
            End Get
        End Property

        Friend ReadOnly Property IsBound() As Boolean
            Get
                Return m_oList IsNot Nothing
            End Get
        End Property

        Friend Sub SetSource(ByVal oDataSource As Object, ByVal sDataMember As String)
            CancelPendingRecord()
            If m_oBindingList IsNot Nothing Then RemoveHandler m_oBindingList.ListChanged, AddressOf List_ListChanged
            m_oDataSource = oDataSource
            m_sDataMember = If(sDataMember, "")
            m_oList = ResolveList(oDataSource, m_sDataMember)
            m_oBindingList = TryCast(m_oList, IBindingList)
            If m_oBindingList IsNot Nothing Then AddHandler m_oBindingList.ListChanged, AddressOf List_ListChanged
            m_oProperties = Nothing
            If m_oList IsNot Nothing Then m_oProperties = ListBindingHelper.GetListItemProperties(m_oList)
            m_sSortColumn = Nothing
            BuildAutoColumns()
        End Sub

        Private Shared Function ResolveList(ByVal oSource As Object, ByVal sMember As String) As IList
            If oSource Is Nothing Then Return Nothing
            If TypeOf oSource Is DataSet Then
                Dim oSet As DataSet = DirectCast(oSource, DataSet)
                If sMember <> "" Then
                    Dim sTable As String = sMember.Split("."c)(0)
                    If oSet.Tables.Contains(sTable) Then Return oSet.Tables(sTable).DefaultView
                    Return Nothing
                End If
                If oSet.Tables.Count > 0 Then Return oSet.Tables(0).DefaultView
                Return Nothing
            End If
            If TypeOf oSource Is DataTable Then Return DirectCast(oSource, DataTable).DefaultView
            If TypeOf oSource Is IList Then Return DirectCast(oSource, IList)
            If TypeOf oSource Is IListSource Then Return DirectCast(oSource, IListSource).GetList()
            Return Nothing
        End Function

        Private Sub BuildAutoColumns()
            m_oAutoColumns.Clear()
            If m_oProperties Is Nothing Then Return
            For Each oProperty As PropertyDescriptor In m_oProperties
                Dim oColumn As New GridBoundColumn(oProperty.Name)
                Dim oType As Type = If(Nullable.GetUnderlyingType(oProperty.PropertyType), oProperty.PropertyType)
                If oType Is GetType(Boolean) Then oColumn.StyleInfo.CellType = "CheckBox"
                m_oAutoColumns.Add(oColumn)
            Next
        End Sub

        Friend Sub OnColumnsChanged()
            m_oGrid.Model.OnSizeChanged()
        End Sub

        ''' <summary>The grid's own bound columns when it has any, else one column per field of the list.</summary>
        Public ReadOnly Property InternalColumns() As GridBoundColumnsCollection
            Get
                If m_oGrid.GridBoundColumns.Count > 0 Then Return m_oGrid.GridBoundColumns
                Return m_oAutoColumns
            End Get
        End Property

        Public ReadOnly Property RecordCount() As Integer
            Get
                If m_oList Is Nothing Then Return 0
                Return m_oList.Count
            End Get
        End Property

        ''' <summary>Index of the last grid row: one per record, plus the new row when records can be added.</summary>
        Friend ReadOnly Property GridRowCount() As Integer
            Get
                Dim iCount As Integer = RecordCount
                If m_oGrid.EnableAddNew AndAlso AllowNew Then iCount += 1
                Return iCount
            End Get
        End Property

        Private ReadOnly Property AllowNew() As Boolean
            Get
                If TypeOf m_oList Is DataView Then Return DirectCast(m_oList, DataView).AllowNew
                If m_oBindingList IsNot Nothing Then Return m_oBindingList.AllowNew
                Return False
            End Get
        End Property

        Public Property EnableAddNew() As Boolean
            Get
                Return m_oGrid.EnableAddNew
            End Get
            Set(ByVal value As Boolean)
                m_oGrid.EnableAddNew = value
            End Set
        End Property

        Public Property EnableEdit() As Boolean
            Get
                Return m_oGrid.EnableEdit
            End Get
            Set(ByVal value As Boolean)
                m_oGrid.EnableEdit = value
            End Set
        End Property

        Public Property EnableRemove() As Boolean
            Get
                Return m_oGrid.EnableRemove
            End Get
            Set(ByVal value As Boolean)
                m_oGrid.EnableRemove = value
            End Set
        End Property

        Public Function ColIndexToField(ByVal colIndex As Integer) As Integer
            Return colIndex - 1
        End Function

        Public Function FieldToColIndex(ByVal field As Integer) As Integer
            Return field + 1
        End Function

        Public Function RowIndexToPosition(ByVal rowIndex As Integer) As Integer
            Return rowIndex - 1
        End Function

        Public Function PositionToRowIndex(ByVal position As Integer) As Integer
            Return position + 1
        End Function

        Public ReadOnly Property CurrentPosition() As Integer
            Get
                Return m_oGrid.CurrentCell.RowIndex - 1
            End Get
        End Property

        Friend Function ColumnAt(ByVal iCol As Integer) As GridBoundColumn
            Dim oColumns As GridBoundColumnsCollection = InternalColumns
            If iCol < 1 OrElse iCol > oColumns.Count Then Return Nothing
            Return oColumns(iCol - 1)
        End Function

        Private Function PropertyOf(ByVal oColumn As GridBoundColumn) As PropertyDescriptor
            If oColumn Is Nothing OrElse m_oProperties Is Nothing Then Return Nothing
            Return m_oProperties.Find(oColumn.MappingName, True)
        End Function

        ''' <summary>The record shown in a grid row (Nothing for the header and the new row).</summary>
        Public Function GetRecord(ByVal rowIndex As Integer) As Object
            Dim iPos As Integer = rowIndex - 1
            If m_oList Is Nothing OrElse iPos < 0 OrElse iPos >= m_oList.Count Then Return Nothing
            Return m_oList(iPos)
        End Function

        ''' <summary>Puts the header text or the record's field value into a cell style.</summary>
        Friend Sub FillCellValue(ByVal iRow As Integer, ByVal iCol As Integer, ByVal oStyle As GridStyleInfo)
            If iCol = 0 Then
                If Not oStyle.HasValue("CellValue") Then oStyle.CellValue = ""
                Return
            End If
            Dim oColumn As GridBoundColumn = ColumnAt(iCol)
            If oColumn Is Nothing Then Return
            If iRow = 0 Then
                oStyle.CellValue = oColumn.HeaderText
                Return
            End If
            Dim oProperty As PropertyDescriptor = PropertyOf(oColumn)
            If oProperty Is Nothing Then Return
            If Not oStyle.HasValue("CellValueType") Then oStyle.CellValueType = If(Nullable.GetUnderlyingType(oProperty.PropertyType), oProperty.PropertyType)
            Dim oRecord As Object = GetRecord(iRow)
            If oRecord Is Nothing Then
                ' The new row's fields are empty, as those of a record just added (DBNull): 018 WinDataGrid.OnCellClick copies them into a DataRow.
                oStyle.CellValue = DBNull.Value
            Else
                oStyle.CellValue = oProperty.GetValue(oRecord)
            End If
        End Sub

        ''' <summary>
        ''' Writes a value to the record's field (the new row adds a record). Text is converted to the field
        ''' type; empty text stores DBNull. Conversion and constraint errors are thrown to the caller.
        ''' </summary>
        Friend Sub StoreCellValue(ByVal iRow As Integer, ByVal iCol As Integer, ByVal oValue As Object)
            Dim oColumn As GridBoundColumn = ColumnAt(iCol)
            If oColumn Is Nothing Then Return
            If iRow = 0 Then
                oColumn.HeaderText = Convert.ToString(oValue)
                Return
            End If
            Dim oProperty As PropertyDescriptor = PropertyOf(oColumn)
            If oProperty Is Nothing OrElse oProperty.IsReadOnly Then Return
            Dim oConverted As Object = ConvertTo(oValue, oProperty.PropertyType)
            Dim oRecord As Object = GetRecord(iRow)
            If oRecord Is Nothing Then
                If iRow - 1 <> RecordCount OrElse Not AllowNew Then Return
                AddRecord(oProperty, oConverted)
                Return
            End If
            oProperty.SetValue(oRecord, oConverted)
            Dim oRowView As DataRowView = TryCast(oRecord, DataRowView)
            If oRowView IsNot Nothing AndAlso oRowView IsNot m_oPendingRecord AndAlso oRowView.IsEdit Then oRowView.EndEdit()
        End Sub

        ''' <summary>Grid row of the record added from the new row and not yet committed, or -1.</summary>
        Friend ReadOnly Property PendingRowIndex() As Integer
            Get
                If m_oPendingRecord Is Nothing OrElse m_oList Is Nothing Then Return -1
                Dim iPos As Integer = m_oList.IndexOf(m_oPendingRecord)
                If iPos < 0 Then Return -1
                Return iPos + 1
            End Get
        End Property

        ''' <summary>Commits the record added from the new row; constraint errors are thrown and the record stays pending.</summary>
        Friend Sub EndPendingRecord()
            If m_oPendingRecord Is Nothing Then Return
            m_oPendingRecord.EndEdit()
            m_oPendingRecord = Nothing
        End Sub

        Friend Sub CancelPendingRecord()
            If m_oPendingRecord Is Nothing Then Return
            Dim oRecord As DataRowView = m_oPendingRecord
            m_oPendingRecord = Nothing
            oRecord.CancelEdit()
        End Sub

        Private Sub AddRecord(ByVal oProperty As PropertyDescriptor, ByVal oValue As Object)
            Dim oView As DataView = TryCast(m_oList, DataView)
            If oView IsNot Nothing Then
                Dim oRowView As DataRowView = oView.AddNew()
                Try
                    oProperty.SetValue(oRowView, oValue)
                Catch
                    oRowView.CancelEdit()
                    Throw
                End Try
                m_oPendingRecord = oRowView
            ElseIf m_oBindingList IsNot Nothing Then
                Dim oRecord As Object = m_oBindingList.AddNew()
                oProperty.SetValue(oRecord, oValue)
                Dim oEdit As ICancelAddNew = TryCast(m_oBindingList, ICancelAddNew)
                If oEdit IsNot Nothing Then oEdit.EndNew(m_oBindingList.IndexOf(oRecord))
            End If
        End Sub

        Private Shared Function ConvertTo(ByVal oValue As Object, ByVal oTarget As Type) As Object
            Dim oType As Type = If(Nullable.GetUnderlyingType(oTarget), oTarget)
            If oValue Is Nothing OrElse TypeOf oValue Is DBNull Then Return DBNull.Value
            Dim sText As String = TryCast(oValue, String)
            If sText IsNot Nothing AndAlso sText = "" Then Return DBNull.Value
            If oType.IsInstanceOfType(oValue) OrElse oType Is GetType(Object) Then Return oValue
            If sText IsNot Nothing Then
                If sText.Trim() = "" Then Return DBNull.Value
                If oType Is GetType(Boolean) Then
                    Select Case sText.Trim().ToLowerInvariant()
                        Case "1", "true", "-1"
                            Return True
                        Case "0", "false"
                            Return False
                    End Select
                End If
                If oType Is GetType(Guid) Then Return New Guid(sText)
                If oType Is GetType(TimeSpan) Then Return TimeSpan.Parse(sText, CultureInfo.CurrentCulture)
            End If
            If TypeOf oValue Is Boolean AndAlso oType IsNot GetType(String) AndAlso oType.IsPrimitive Then Return Convert.ChangeType(If(CBool(oValue), 1, 0), oType)
            Return Convert.ChangeType(oValue, oType, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>Removes the records at the given positions (0-based, inclusive).</summary>
        Public Sub RemoveRecords(ByVal fromPosition As Integer, ByVal toPosition As Integer)
            If m_oList Is Nothing Then Return
            For iPos As Integer = Math.Min(toPosition, m_oList.Count - 1) To Math.Max(fromPosition, 0) Step -1
                Dim oRowView As DataRowView = TryCast(m_oList(iPos), DataRowView)
                If oRowView IsNot Nothing Then
                    oRowView.Delete()
                Else
                    m_oList.RemoveAt(iPos)
                End If
            Next
            m_oGrid.Model.OnSizeChanged()
        End Sub

        ''' <summary>Sorts the list by a grid column; sorting again by it reverses the order.</summary>
        Public Sub Sort(ByVal colIndex As Integer)
            Dim oColumn As GridBoundColumn = ColumnAt(colIndex)
            If oColumn Is Nothing Then Return
            Dim oView As DataView = TryCast(m_oList, DataView)
            If oView IsNot Nothing Then
                If String.Equals(m_sSortColumn, oColumn.MappingName, StringComparison.OrdinalIgnoreCase) Then
                    m_bSortDescending = Not m_bSortDescending
                Else
                    m_sSortColumn = oColumn.MappingName
                    m_bSortDescending = False
                End If
                oView.Sort = "[" & m_sSortColumn.Replace("]", "\]") & "]" & If(m_bSortDescending, " DESC", " ASC")
            ElseIf m_oBindingList IsNot Nothing AndAlso m_oBindingList.SupportsSorting Then
                Dim oProperty As PropertyDescriptor = PropertyOf(oColumn)
                If oProperty Is Nothing Then Return
                Dim iDirection As ListSortDirection = ListSortDirection.Ascending
                If m_oBindingList.IsSorted AndAlso m_oBindingList.SortProperty Is oProperty AndAlso m_oBindingList.SortDirection = ListSortDirection.Ascending Then iDirection = ListSortDirection.Descending
                m_oBindingList.ApplySort(oProperty, iDirection)
            End If
        End Sub

        Friend ReadOnly Property SortColumn() As String
            Get
                Return m_sSortColumn
            End Get
        End Property

        Friend ReadOnly Property SortDescending() As Boolean
            Get
                Return m_bSortDescending
            End Get
        End Property

        Private Sub List_ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            Select Case e.ListChangedType
                Case ListChangedType.ItemChanged
                    m_oGrid.Model.OnChanged()
                Case ListChangedType.PropertyDescriptorAdded, ListChangedType.PropertyDescriptorDeleted, ListChangedType.PropertyDescriptorChanged
                    m_oProperties = ListBindingHelper.GetListItemProperties(m_oList)
                    BuildAutoColumns()
                    m_oGrid.InvalidateView()
                Case Else
                    m_oGrid.InvalidateView()
            End Select
        End Sub
    End Class

    ''' <summary>A grid showing the records of a list, one row per record and one column per bound column.</summary>
    Public Class GridDataBoundGrid
        Inherits GridControlBase

        Private m_oBinder As GridDataBinder
        Private m_oGridBoundColumns As GridBoundColumnsCollection
        Private m_oDataSource As Object
        Private m_sDataMember As String = ""
        Private m_bEnableAddNew As Boolean = True
        Private m_bEnableEdit As Boolean = True
        Private m_bEnableRemove As Boolean = True
        Private m_iSortBehavior As GridSortBehavior = GridSortBehavior.DoubleClick
        Private m_bOptimizeInsertRemoveCells As Boolean

        Public Event RowEnter As GridRowEventHandler
        Public Event RowLeave As GridRowEventHandler
        Public Event RowEditing As GridRowEventHandler
        Public Event RowSaved As GridRowEventHandler
        Public Event RowsDeleting As GridRowRangeEventHandler
        Public Event RowsDeleted As GridRowRangeEventHandler

        Public Sub New()
            MyBase.New()
            m_oGridBoundColumns = New GridBoundColumnsCollection(Me)
            m_oBinder = New GridDataBinder(Me)
            Me.Model.RowCount = 0
            Me.Model.ColCount = 0
            Me.Model.Binder = m_oBinder
            Me.Model.NumberedRowHeaders = False
            Me.Model.NumberedColHeaders = False
            Me.Model.ColWidths(0) = 20
        End Sub

        Friend Overrides Sub OnModelReplaced()
            Me.Model.Binder = m_oBinder
        End Sub

        Public ReadOnly Property Binder() As GridDataBinder
            Get
                Return m_oBinder
            End Get
        End Property

        Public ReadOnly Property GridBoundColumns() As GridBoundColumnsCollection
            Get
                Return m_oGridBoundColumns
            End Get
        End Property

        ''' <summary>The data shown: a DataTable, DataView, DataSet (with DataMember) or list.</summary>
        <AttributeProvider(GetType(IListSource))> _
        Public Property DataSource() As Object
            Get
                Return m_oDataSource
            End Get
            Set(ByVal value As Object)
                If Me.CurrentCell.IsEditing Then View.CancelEdit()
                m_oDataSource = value
                Rebind()
            End Set
        End Property

        Public Property DataMember() As String
            Get
                Return m_sDataMember
            End Get
            Set(ByVal value As String)
                m_sDataMember = If(value, "")
                If m_oDataSource IsNot Nothing Then Rebind()
            End Set
        End Property

        Private Sub Rebind()
            Me.CurrentCell.SetPosition(-1, -1)
            m_oBinder.SetSource(m_oDataSource, m_sDataMember)
            SyncView()
        End Sub

        Public Property EnableAddNew() As Boolean
            Get
                Return m_bEnableAddNew
            End Get
            Set(ByVal value As Boolean)
                m_bEnableAddNew = value
                Me.Model.OnSizeChanged()
            End Set
        End Property

        Public Property EnableEdit() As Boolean
            Get
                Return m_bEnableEdit
            End Get
            Set(ByVal value As Boolean)
                m_bEnableEdit = value
            End Set
        End Property

        Public Property EnableRemove() As Boolean
            Get
                Return m_bEnableRemove
            End Get
            Set(ByVal value As Boolean)
                ' EnableRemove is only stored in this stub: DeleteRecordsAtRowIndex and
                ' RemoveRecords delete records whatever its value. In Syncfusion, turning it off
                ' stops the user from removing records through the grid.
                m_bEnableRemove = value
            End Set
        End Property

        Public Property SortBehavior() As GridSortBehavior
            Get
                Return m_iSortBehavior
            End Get
            Set(ByVal value As GridSortBehavior)
                m_iSortBehavior = value
            End Set
        End Property

        Public Property OptimizeInsertRemoveCells() As Boolean
            Get
                Return m_bOptimizeInsertRemoveCells
            End Get
            Set(ByVal value As Boolean)
                ' OptimizeInsertRemoveCells is only stored: nothing in this stub reads it, so it
                ' has no effect here. In Syncfusion, it changes how the grid handles rows being
                ' inserted and removed.
                m_bOptimizeInsertRemoveCells = value
            End Set
        End Property

        ''' <summary>Sorts the records by a grid column (again by the same column reverses the order).</summary>
        Public Sub SortColumn(ByVal colIndex As Integer)
            m_oBinder.Sort(colIndex)
            If colIndex >= 1 AndAlso colIndex - 1 < View.ColumnCount AndAlso (m_iSortBehavior And GridSortBehavior.NoMultisortAndHideSortIcon) = 0 Then
                For Each oColumn As DataGridViewColumn In View.Columns
                    oColumn.HeaderCell.SortGlyphDirection = SortOrder.None
                Next
                View.Columns(colIndex - 1).HeaderCell.SortGlyphDirection = If(m_oBinder.SortDescending, SortOrder.Descending, SortOrder.Ascending)
            End If
        End Sub

        ''' <summary>Stores the current cell's edit and commits a record added from the new row.</summary>
        Public Sub CommitChanges()
            If Me.CurrentCell.IsEditing Then Me.CurrentCell.ConfirmChanges()
            Dim iRow As Integer = m_oBinder.PendingRowIndex
            If iRow > 0 Then
                m_oBinder.EndPendingRecord()
                OnRowSaved(New GridRowEventArgs(iRow))
            End If
        End Sub

        Friend Overrides Function IsCellReadOnly(ByVal iRow As Integer, ByVal iCol As Integer) As Boolean
            If Not m_bEnableEdit AndAlso iRow <= m_oBinder.RecordCount Then Return True
            Return MyBase.IsCellReadOnly(iRow, iCol)
        End Function

        ''' <summary>Deletes the records shown in grid rows from..to, raising RowsDeleting (cancellable) and RowsDeleted.</summary>
        Public Sub DeleteRecordsAtRowIndex(ByVal fromRow As Integer, ByVal toRow As Integer)
            Dim iFrom As Integer = Math.Max(fromRow, 1)
            Dim iTo As Integer = Math.Min(toRow, m_oBinder.RecordCount)
            If iTo < iFrom Then Return
            Dim oArgs As New GridRowRangeEventArgs(iFrom, iTo)
            OnRowsDeleting(oArgs)
            If oArgs.Cancel Then Return
            If Me.CurrentCell.IsEditing Then View.CancelEdit()
            m_oBinder.RemoveRecords(iFrom - 1, iTo - 1)
            OnRowsDeleted(New GridRowRangeEventArgs(iFrom, iTo))
        End Sub

        Protected Overridable Sub OnRowsDeleting(ByVal e As GridRowRangeEventArgs)
            RaiseEvent RowsDeleting(Me, e)
        End Sub

        Protected Overridable Sub OnRowsDeleted(ByVal e As GridRowRangeEventArgs)
            RaiseEvent RowsDeleted(Me, e)
        End Sub

        Protected Overridable Sub OnRowEnter(ByVal e As GridRowEventArgs)
            RaiseEvent RowEnter(Me, e)
        End Sub

        Protected Overridable Sub OnRowLeave(ByVal e As GridRowEventArgs)
            RaiseEvent RowLeave(Me, e)
        End Sub

        Protected Overridable Sub OnRowEditing(ByVal e As GridRowEventArgs)
            RaiseEvent RowEditing(Me, e)
        End Sub

        Protected Overridable Sub OnRowSaved(ByVal e As GridRowEventArgs)
            RaiseEvent RowSaved(Me, e)
        End Sub

        ''' <summary>Leaving the row of a record added from the new row commits it; a constraint error keeps the user in the row.</summary>
        Friend Overrides Function OnViewRowValidating(ByVal iRow As Integer) As Boolean
            If m_oBinder.PendingRowIndex <> iRow Then Return True
            Try
                m_oBinder.EndPendingRecord()
                OnRowSaved(New GridRowEventArgs(iRow))
                Return True
            Catch ex As Exception
                Me.CurrentCell.SetError(ex)
                OnCurrentCellConfirmChangesFailed(EventArgs.Empty)
                Return False
            End Try
        End Function

        ''' <summary>The focus leaving the grid commits the record added from the new row, as leaving its row does.</summary>
        Protected Overrides Sub OnValidating(ByVal e As CancelEventArgs)
            If m_oBinder.PendingRowIndex > 0 AndAlso Not OnViewRowValidating(m_oBinder.PendingRowIndex) Then e.Cancel = True
            MyBase.OnValidating(e)
        End Sub

        Friend Overrides Function OnViewCancelRow(ByVal iRow As Integer) As Boolean
            If m_oBinder.PendingRowIndex <> iRow Then Return False
            m_oBinder.CancelPendingRecord()
            Return True
        End Function

        Friend Overrides Sub OnViewRowEnter(ByVal iRow As Integer)
            OnRowEnter(New GridRowEventArgs(iRow))
        End Sub

        Friend Overrides Sub OnViewRowLeave(ByVal iRow As Integer)
            OnViewRowValidating(iRow)
            OnRowLeave(New GridRowEventArgs(iRow))
        End Sub

        Friend Overrides Sub OnViewRowEditing(ByVal iRow As Integer)
            OnRowEditing(New GridRowEventArgs(iRow))
        End Sub

        ''' <summary>Sorts by the clicked column when SortBehavior asks for that kind of click.</summary>
        Friend Overrides Sub OnViewHeaderClick(ByVal iCol As Integer, ByVal bDoubleClick As Boolean)
            If m_iSortBehavior = GridSortBehavior.None Then Return
            Dim bSingle As Boolean = (m_iSortBehavior And GridSortBehavior.SingleClick) <> 0
            Dim bDouble As Boolean = (m_iSortBehavior And GridSortBehavior.DoubleClick) <> 0
            If (bDoubleClick AndAlso bDouble) OrElse (Not bDoubleClick AndAlso bSingle) Then SortColumn(iCol)
        End Sub

    End Class

End Namespace
