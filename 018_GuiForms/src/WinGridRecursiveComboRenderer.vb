' A combo box cell renderer for a data-bound Syncfusion grid that fills its dropdown list with a
' filtered view of the column's DataTable. When a cell is initialized and each time the dropdown
' opens, it asks the cell model (WinGridRecursiveComboModel) for a filter string through
' OnQueryFilterString. It applies that string as RowFilter on one shared DataView and binds the
' list part to that view. While the current cell is being edited, drawing hides the dropdown
' button. Every override catches its own errors: a LogSavedException shows its message, and any
' other exception is sent to the remote log first and then shown as a generic error.
Imports Generic.Log
Imports Generic.Resources
Imports Generic.Log.Client

''' ----------------------------------------------------------------------
''' Project	 : Gui.Forms
''' Namespace:  Gui.Forms
''' Class	 : WinGridRecursiveComboRenderer
''' 
''' ----------------------------------------------------------------------
''' <summary>
''' Gibt eine Vorerkennung und Filterung an Kindelementen in einer TreeGrid
''' nach der Selektion
''' </summary>
''' ----------------------------------------------------------------------
Public Class WinGridRecursiveComboRenderer
    Inherits Syncfusion.Windows.Forms.Grid.GridComboBoxCellRenderer

    '***
    '*	Declarations
    '***
    Private m_dViewSource As New DataView
    ''' <summary>
    ''' Holds the column's DataSource from the most recent binding, the same object that
    ''' m_dViewSource wraps as its Table.
    ''' </summary>
    Private m_oDataSource As Object

    '***
    '*	Constructor
    '***
    Public Sub New(ByVal control As Syncfusion.Windows.Forms.Grid.GridControlBase, ByVal model As Syncfusion.Windows.Forms.Grid.GridCellModelBase)
        ' The model passed here must be a WinGridRecursiveComboModel, because DataBinding casts
        ' Model to that type; any other model makes every binding fail into the error handler.
        MyBase.New(control, model)
    End Sub

    '***
    '*	Element draw
    '***

#Region "Draw elements"

    ''' <summary>
    ''' The base initialization runs first, then the list is bound for the cell being initialized,
    ''' so its filtered content is ready before editing starts.
    ''' </summary>
    Protected Overrides Sub OnInitialize(ByVal rowIndex As Integer, ByVal colIndex As Integer)
        MyBase.OnInitialize(rowIndex, colIndex)

        Try
            ' Uses the overload with explicit indexes, because the cell is given by the arguments
            ' rather than by the renderer's current position.
            DataBinding(rowIndex, colIndex)
        Catch exErr As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exErr.Message)

        Catch exErr As Exception
            LogClient.SaveErrorInRemoteLogFile(exErr)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    Protected Overrides Sub OnDraw(ByVal g As Graphics, ByVal clientRectangle As Rectangle, ByVal rowIndex As Integer, ByVal colIndex As Integer, ByVal style As Syncfusion.Windows.Forms.Grid.GridStyleInfo)

        Try
            ' The button is hidden only for the current cell while it is in edit mode; every other
            ' cell shows it.
            If IsEditing AndAlso Grid.CurrentCell.RowIndex = rowIndex AndAlso Grid.CurrentCell.ColIndex = colIndex Then
                style.ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Hide
                Dim rect As Rectangle = Grid.ViewLayout.RangeInfoToRectangle(Syncfusion.Windows.Forms.Grid.GridRangeInfo.Cell(rowIndex, colIndex), True)
                ' Sets the drawing width to the full width of the cell's layout rectangle, so the
                ' text can use the space the hidden button would take.
                clientRectangle.Width = rect.Width
            Else
                style.ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Show
            End If
        Catch exErr As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exErr.Message)

        Catch exErr As Exception
            LogClient.SaveErrorInRemoteLogFile(exErr)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

        ' Runs after the try block, so the cell is drawn even if adjusting the style failed.
        MyBase.OnDraw(g, clientRectangle, rowIndex, colIndex, style)
    End Sub

#End Region

#Region "DropDown"

    Protected Overrides Sub OnShowDropDown()

        Try
            ' Binds again before every opening, so the filter is re-queried with the current state
            ' of the model's handler.
            DataBinding()
        Catch exErr As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exErr.Message)

        Catch exErr As Exception
            LogClient.SaveErrorInRemoteLogFile(exErr)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

        ' The base opens the popup only after the list's data source and filter are in place.
        MyBase.OnShowDropDown()
    End Sub

    Protected Overrides Sub OnCloseDropDown(ByVal reason As Syncfusion.Windows.Forms.PopupCloseType)

        Try
            ' Throws InvalidCastException if the grid is not a GridDataBoundGrid; the catch below
            ' logs it and shows the error.
            Dim c As Syncfusion.Windows.Forms.Grid.GridDataBoundGrid = CType(Grid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)
            Dim col As Syncfusion.Windows.Forms.Grid.GridBoundColumn = c.Binder.InternalColumns(c.Binder.ColIndexToField(ColIndex))

        Catch exErr As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exErr.Message)

        Catch exErr As Exception
            LogClient.SaveErrorInRemoteLogFile(exErr)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

        MyBase.OnCloseDropDown(reason)
    End Sub

#End Region

#Region "Private"

    ''' <summary>
    ''' Works the same as the overload with indexes, but takes the cell from the renderer's current
    ''' RowIndex and ColIndex.
    ''' </summary>
    Private Sub DataBinding()

        Dim oModel As WinGridRecursiveComboModel
        Dim oEvent As WinGridQueryFilterStringEventArgs
        Dim sFilter As String

        Try
            ' init the event to query filter string
            oModel = CType(Model, WinGridRecursiveComboModel)
            oEvent = New WinGridQueryFilterStringEventArgs(RowIndex, ColIndex)
            ' The model raises the query, and a handler fills oEvent.FilterString, which is then
            ' used as the DataView's RowFilter.
            oModel.OnQueryFilterString(oEvent)

            ' get column info
            Dim c As Syncfusion.Windows.Forms.Grid.GridDataBoundGrid = CType(Grid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)
            ' ColIndexToField turns the grid column index into the binder field index that
            ' InternalColumns is keyed by.
            Dim col As Syncfusion.Windows.Forms.Grid.GridBoundColumn = c.Binder.InternalColumns(c.Binder.ColIndexToField(ColIndex))
            m_oDataSource = col.StyleInfo.DataSource

            ' Set datatbale of resultview
            m_dViewSource.Table = CType(col.StyleInfo.DataSource, DataTable)

            ' set filter
            m_dViewSource.RowFilter = oEvent.FilterString

            ' set DataSource from resultView to ListBoxPart in SuperCombo
            ListBoxPart.DisplayMember = col.StyleInfo.DisplayMember
            ListBoxPart.ValueMember = col.StyleInfo.ValueMember
            ' Display and value members are set before the data source, so the list binds with
            ' both already defined.
            ListBoxPart.DataSource = m_dViewSource

        Catch exErr As LogSavedException
            ' A LogSavedException has already been logged, so only its message is shown; other
            ' exceptions go to the remote log before the generic error.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exErr.Message)

        Catch exErr As Exception
            LogClient.SaveErrorInRemoteLogFile(exErr)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    Private Sub DataBinding(ByVal iRow As Integer, ByVal iCol As Integer)

        Dim oModel As WinGridRecursiveComboModel
        Dim oEvent As WinGridQueryFilterStringEventArgs
        Dim sFilter As String

        Try
            ' init the event to query filter string
            oModel = CType(Model, WinGridRecursiveComboModel)
            oEvent = New WinGridQueryFilterStringEventArgs(iRow, iCol)
            oModel.OnQueryFilterString(oEvent)

            ' get column info
            Dim c As Syncfusion.Windows.Forms.Grid.GridDataBoundGrid = CType(Grid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)
            ' If the column's DataSource is not a DataTable, the cast on the next assignment
            ' throws, and no list binding happens for this call.
            Dim col As Syncfusion.Windows.Forms.Grid.GridBoundColumn = c.Binder.InternalColumns(c.Binder.ColIndexToField(iCol))
            m_oDataSource = col.StyleInfo.DataSource

            ' Set datatbale of resultview
            m_dViewSource.Table = CType(col.StyleInfo.DataSource, DataTable)

            ' set filter
            m_dViewSource.RowFilter = oEvent.FilterString

            ' set DataSource from resultView to ListBoxPart in SuperCombo
            ListBoxPart.DisplayMember = col.StyleInfo.DisplayMember
            ListBoxPart.ValueMember = col.StyleInfo.ValueMember
            ' The list shows only the DataView rows that pass the filter queried for this cell.
            ListBoxPart.DataSource = m_dViewSource

        Catch exErr As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exErr.Message)

        Catch exErr As Exception
            LogClient.SaveErrorInRemoteLogFile(exErr)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

#End Region

End Class
