' Paged result grid that hands all fetching and selecting back to its caller. The pagination
' grid's page and ordering events come back out as this form's events with the form itself as
' sender. Bind stores the table, clears the selection and reapplies the current column view. Row
' clicks build m_aSelectedRows, and Select or a double click hands a copy of it out through
' DataSelected. Every button and grid handler runs through ShowError, so failures become messages
' there. Bind and SetView instead pass a LogSavedException back to whoever called them.
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Gui.Forms

''' <summary>
''' The results of a search in a paged grid. The page, order and print buttons raise events so that
''' the caller fetches the rows (NextPage, PreviousPage, OrderByColumn, BeforePrint...) and hands them
''' back with Bind; the sender of those events is the form itself. Select (or a double click) raises
''' DataSelected with the rows chosen. The view shows all the columns or only BasicColumns.
''' </summary>
Public Class FormResults
    Inherits WinForm

    ''' <summary>Which columns the grid shows.</summary>
    Public Enum ColumnsView
        All
        Basic
    End Enum

#Region "Eventos"
    Public Event DataSelected(ByVal DataRowsCollection As ArrayList)
    ''' <summary>
    ''' The page number, ordering column and direction come straight from the pagination grid. The
    ''' caller uses them to fetch the page and then calls Bind.
    ''' </summary>
    Public Event NextPage(ByVal sender As Object, ByVal iPageNum As Integer, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Utilities.DataOrdering)
    Public Event PreviousPage(ByVal sender As Object, ByVal iPageNum As Integer, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Utilities.DataOrdering)
    ''' <summary>
    ''' colName and colIndex are passed exactly as the grid reports them.
    ''' </summary>
    Public Event OrderByColumn(ByVal sender As Object, ByVal colName As String, ByVal colIndex As Integer, ByVal iOrderingDirection As Utilities.DataOrdering)
    Public Event BeforePrint(ByVal sender As Object)
    Public Event BeforePrintPreview(ByVal sender As Object)
    ''' <summary>
    ''' Raised only from buttonSearch, which is visible only while DesdeBusquedaAvanzada is True.
    ''' </summary>
    Public Event SearchAgain()
    ''' <summary>
    ''' Raised after the new view has been applied to the grid.
    ''' </summary>
    Public Event ChangeColumnsView(ByVal View As ColumnsView)
#End Region

#Region "Controles"
    Public WithEvents panelFill As WinPanel
    Public WithEvents labelFilter As WinLabel
    Public WithEvents oWinPaginationDataGrid As WinPaginationDataGrid
    Public WithEvents panelButtons As WinPanel
    Public WithEvents buttonSearch As WinButton
    Public WithEvents buttonPrint As WinButton
    Public WithEvents buttonPrintPreview As WinButton
    Public WithEvents buttonPrintClipboard As WinButton
    Public WithEvents buttonViewAllColumns As WinButton
    Public WithEvents buttonViewBasicColumns As WinButton
    Public WithEvents buttonSelect As WinButton
#End Region

    ''' <summary>
    ''' Set by Bind. ApplyView reads its column ordinals and does nothing while it is Nothing or has
    ''' no columns.
    ''' </summary>
    Private m_dTableOriginal As DataTable
    Private m_aBasicColumns As ArrayList
    ''' <summary>
    ''' The view outlives Bind calls, so a Basic view stays Basic from page to page. It starts as
    ''' All.
    ''' </summary>
    Private m_iView As ColumnsView = ColumnsView.All
    Private m_bMultipleSelection As Boolean
    ''' <summary>
    ''' The rows picked by clicks, in click order. Bind empties it, so a selection never mixes rows
    ''' of two bound tables.
    ''' </summary>
    Private ReadOnly m_aSelectedRows As New ArrayList
    Private m_iEntidadABuscar As Integer
    Private m_sConsulta As String
    Private m_bDesdeBusquedaAvanzada As Boolean

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.panelFill = New WinPanel
        Me.labelFilter = New WinLabel
        Me.oWinPaginationDataGrid = New WinPaginationDataGrid
        Me.panelButtons = New WinPanel
        Me.buttonSearch = New WinButton
        Me.buttonPrint = New WinButton
        Me.buttonPrintPreview = New WinButton
        Me.buttonPrintClipboard = New WinButton
        Me.buttonViewAllColumns = New WinButton
        Me.buttonViewBasicColumns = New WinButton
        Me.buttonSelect = New WinButton
        Me.panelFill.SuspendLayout()
        Me.panelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'labelFilter
        '
        Me.labelFilter.Dock = DockStyle.Top
        Me.labelFilter.ReadOnly = True
        Me.labelFilter.Name = "labelFilter"
        '
        'oWinPaginationDataGrid
        '
        Me.oWinPaginationDataGrid.Dock = DockStyle.Fill
        Me.oWinPaginationDataGrid.Name = "oWinPaginationDataGrid"
        '
        'panelFill
        '
        Me.panelFill.Controls.Add(Me.oWinPaginationDataGrid)
        Me.panelFill.Controls.Add(Me.labelFilter)
        Me.panelFill.Dock = DockStyle.Fill
        Me.panelFill.Name = "panelFill"
        '
        'buttons
        '
        InitButton(Me.buttonSearch, "buttonSearch", "TextBuscar", 6)
        InitButton(Me.buttonPrint, "buttonPrint", "TextPrint", 92)
        InitButton(Me.buttonPrintPreview, "buttonPrintPreview", "TextPrintPreview", 178)
        InitButton(Me.buttonPrintClipboard, "buttonPrintClipboard", "TextPrintClipboard", 264)
        InitButton(Me.buttonViewAllColumns, "buttonViewAllColumns", "TextVerTodasLasColumnas", 350)
        InitButton(Me.buttonViewBasicColumns, "buttonViewBasicColumns", "TextVerColumnasBasicas", 436)
        InitButton(Me.buttonSelect, "buttonSelect", "TextAceptar", 522)
        Me.buttonSearch.Visible = False
        '
        'panelButtons
        '
        Me.panelButtons.Controls.AddRange(New Control() {Me.buttonSearch, Me.buttonPrint, Me.buttonPrintPreview, Me.buttonPrintClipboard, _
                                                         Me.buttonViewAllColumns, Me.buttonViewBasicColumns, Me.buttonSelect})
        Me.panelButtons.Dock = DockStyle.Bottom
        Me.panelButtons.Height = 40
        Me.panelButtons.Name = "panelButtons"
        '
        'FormResults
        '
        Me.ClientSize = New Size(720, 390)
        Me.Controls.Add(Me.panelFill)
        Me.Controls.Add(Me.panelButtons)
        Me.Name = "FormResults"
        Me.panelFill.ResumeLayout(False)
        Me.panelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Every button is 80 by 24 at top 8. The left offsets 6, 92, 178 and so on step by 86, leaving
    ''' 6 pixels between buttons.
    ''' </summary>
    Private Shared Sub InitButton(ByVal oButton As WinButton, ByVal sName As String, ByVal sResourceKey As String, ByVal iLeft As Integer)
        oButton.Name = sName
        oButton.ResourceKeyForText = sResourceKey
        oButton.Location = New Point(iLeft, 8)
        oButton.Size = New Size(80, 24)
    End Sub

#Region "Propiedades"
    ''' <summary>The table last bound.</summary>
    Public ReadOnly Property dTableOriginal() As DataTable
        Get
            Return m_dTableOriginal
        End Get
    End Property

    ''' <summary>The columns (DataColumn) of the basic view; entries that are Nothing are ignored.</summary>
    Public Property BasicColumns() As ArrayList
        Get
            Return m_aBasicColumns
        End Get
        Set(ByVal Value As ArrayList)
            m_aBasicColumns = Value
        End Set
    End Property

    ''' <summary>When True, Ctrl+click adds rows to the selection.</summary>
    Public Property MultipleSelection() As Boolean
        Get
            Return m_bMultipleSelection
        End Get
        Set(ByVal Value As Boolean)
            m_bMultipleSelection = Value
        End Set
    End Property

    Public Property RowsPerPage() As Integer
        Get
            Return oWinPaginationDataGrid.RowsPerPage
        End Get
        Set(ByVal Value As Integer)
            oWinPaginationDataGrid.RowsPerPage = Value
        End Set
    End Property

    ''' <summary>How many rows the whole search has (for the pages).</summary>
    Public Property RegisterCount() As Integer
        Get
            Return oWinPaginationDataGrid.RegisterCount
        End Get
        Set(ByVal Value As Integer)
            oWinPaginationDataGrid.RegisterCount = Value
        End Set
    End Property

    Public Property EntidadABuscar() As Integer
        Get
            Return m_iEntidadABuscar
        End Get
        Set(ByVal Value As Integer)
            m_iEntidadABuscar = Value
        End Set
    End Property

    ''' <summary>The query that gave the results, to fetch other pages.</summary>
    Public Property Consulta() As String
        Get
            Return m_sConsulta
        End Get
        Set(ByVal Value As String)
            m_sConsulta = Value
        End Set
    End Property

    ''' <summary>True when the search came from the advanced search: the search button is shown to search again.</summary>
    Public Property DesdeBusquedaAvanzada() As Boolean
        Get
            Return m_bDesdeBusquedaAvanzada
        End Get
        Set(ByVal Value As Boolean)
            m_bDesdeBusquedaAvanzada = Value
            ' Also shows or hides buttonSearch, which InitializeComponent starts hidden.
            buttonSearch.Visible = Value
        End Set
    End Property

    Public Property OrderingColumn() As Integer
        Get
            Return oWinPaginationDataGrid.OrderingColumn
        End Get
        Set(ByVal Value As Integer)
            oWinPaginationDataGrid.OrderingColumn = Value
        End Set
    End Property

    Public Property OrderingDirection() As Utilities.DataOrdering
        Get
            Return oWinPaginationDataGrid.OrderingDirection
        End Get
        Set(ByVal Value As Utilities.DataOrdering)
            oWinPaginationDataGrid.OrderingDirection = Value
        End Set
    End Property
#End Region

#Region "Métodos"
    ''' <summary>Shows the rows in the grid, keeping the current view of the columns.</summary>
    Public Sub Bind(ByVal dTable As DataTable)
        Try
            ' Stored first so that ApplyView works on the new table's columns.
            m_dTableOriginal = dTable
            m_aSelectedRows.Clear()
            oWinPaginationDataGrid.Grid.Bind(dTable)
            ' Reapplies the current view to the new rows.
            ApplyView()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>Hides every column that is not in BasicColumns.</summary>
    Public Sub ShowBasicColumnsOnly()
        SetView(ColumnsView.Basic)
    End Sub

    Private Sub SetView(ByVal iView As ColumnsView)
        Try
            ' The view is recorded before ApplyView, which reads it. If ApplyView throws,
            ' ChangeColumnsView is not raised.
            m_iView = iView
            ApplyView()
            RaiseEvent ChangeColumnsView(iView)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>Grid column n + 1 shows table column n (column 0 is the row header).</summary>
    Private Sub ApplyView()
        ' Before the first Bind this returns at once, so ShowBasicColumnsOnly only records the
        ' view and Bind applies it later.
        If m_dTableOriginal Is Nothing OrElse m_dTableOriginal.Columns.Count = 0 Then Exit Sub
        Dim oGrid As WinDataGrid = oWinPaginationDataGrid.Grid
        ' Hides (Basic) or shows (All) grid columns 1 to Count in one call. For a table of 5
        ' columns that is grid columns 1 to 5.
        oGrid.SetColHidden(1, m_dTableOriginal.Columns.Count, m_iView = ColumnsView.Basic)
        ' With BasicColumns left as Nothing, the Basic view leaves every data column hidden.
        If m_iView = ColumnsView.Basic AndAlso Not m_aBasicColumns Is Nothing Then
            For Each oColumn As Object In m_aBasicColumns
                ' Entries are matched by ColumnName, not by reference, so a DataColumn from
                ' another table with the same name works. Entries that are not DataColumns, or
                ' whose name the table lacks, are skipped.
                If TypeOf oColumn Is DataColumn AndAlso m_dTableOriginal.Columns.Contains(CType(oColumn, DataColumn).ColumnName) Then
                    ' For example, a basic column at Ordinal 2 is grid column 3.
                    Dim iCol As Integer = m_dTableOriginal.Columns(CType(oColumn, DataColumn).ColumnName).Ordinal + 1
                    oGrid.SetColHidden(iCol, iCol, False)
                End If
            Next
        End If
    End Sub

    Private Sub SelectRows()
        ' A copy, so later clicks do not change the list the caller received.
        Dim aRows As New ArrayList(m_aSelectedRows)
        ' With nothing clicked, no event is raised and Select does nothing.
        If aRows.Count > 0 Then RaiseEvent DataSelected(aRows)
    End Sub
#End Region

#Region "Manejadores"
    Private Sub Grid_RowClick(ByVal sender As Object, ByVal dRow As DataRow)
        ' Ctrl only counts when MultipleSelection is True. Otherwise Ctrl+click acts as a plain
        ' click.
        If m_bMultipleSelection AndAlso (Control.ModifierKeys And Keys.Control) = Keys.Control Then
            ' A Ctrl+click toggles the row: clicking an already selected row removes it.
            If m_aSelectedRows.Contains(dRow) Then m_aSelectedRows.Remove(dRow) Else m_aSelectedRows.Add(dRow)
        Else
            ' A plain click replaces the whole selection with this one row.
            m_aSelectedRows.Clear()
            m_aSelectedRows.Add(dRow)
        End If
    End Sub

    Private Sub Grid_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Same path as buttonSelect: DataSelected receives the rows collected by clicks.
        ShowError(Sub() SelectRows())
    End Sub

    Private Sub FormResults_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Grid is reached through a property of the pagination control, so its events cannot use
        ' Handles and are attached here.
        AddHandler oWinPaginationDataGrid.Grid.RowClick, AddressOf Grid_RowClick
        AddHandler oWinPaginationDataGrid.Grid.DoubleClick, AddressOf Grid_DoubleClick
    End Sub

    Private Sub buttonSelect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonSelect.Click
        ShowError(Sub() SelectRows())
    End Sub

    Private Sub buttonSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonSearch.Click
        ShowError(Sub() RaiseEvent SearchAgain())
    End Sub

    Private Sub buttonViewAllColumns_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonViewAllColumns.Click
        ShowError(Sub() SetView(ColumnsView.All))
    End Sub

    Private Sub buttonViewBasicColumns_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonViewBasicColumns.Click
        ShowError(Sub() SetView(ColumnsView.Basic))
    End Sub

    ''' <summary>The caller may bind every row first (BeforePrint), so the whole list is printed.</summary>
    Private Sub buttonPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonPrint.Click
        ShowError(Sub()
                      ' The event runs synchronously before Print, so a handler can bind every row
                      ' first.
                      RaiseEvent BeforePrint(Me)
                      oWinPaginationDataGrid.Grid.Print()
                  End Sub)
    End Sub

    Private Sub buttonPrintPreview_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonPrintPreview.Click
        ShowError(Sub()
                      RaiseEvent BeforePrintPreview(Me)
                      oWinPaginationDataGrid.Grid.PrintPreview()
                  End Sub)
    End Sub

    ''' <summary>Copies the visible columns, tab separated, with their titles.</summary>
    Private Sub buttonPrintClipboard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonPrintClipboard.Click
        ShowError(Sub() Clipboard.SetText(oWinPaginationDataGrid.Grid.DataGridToStringData(vbCrLf, vbTab, False, False)))
    End Sub

    Private Sub oWinPaginationDataGrid_NextPage(ByVal sender As Object, ByVal iPageNum As Integer, ByVal colIndex As Integer, ByVal OrderingType As Utilities.DataOrdering) Handles oWinPaginationDataGrid.NextPage
        ' The sender is replaced by Me, so handlers receive this form rather than the inner grid.
        ShowError(Sub() RaiseEvent NextPage(Me, iPageNum, colIndex, OrderingType))
    End Sub

    Private Sub oWinPaginationDataGrid_PreviousPage(ByVal sender As Object, ByVal iPageNum As Integer, ByVal colIndex As Integer, ByVal OrderingType As Utilities.DataOrdering) Handles oWinPaginationDataGrid.PreviousPage
        ShowError(Sub() RaiseEvent PreviousPage(Me, iPageNum, colIndex, OrderingType))
    End Sub

    Private Sub oWinPaginationDataGrid_OrderByColumn(ByVal sender As Object, ByVal colName As String, ByVal colIndex As Integer, ByVal OrderingType As Utilities.DataOrdering) Handles oWinPaginationDataGrid.OrderByColumn
        ' Sorting is left to the caller too, which reorders the rows and binds them again.
        ShowError(Sub() RaiseEvent OrderByColumn(Me, colName, colIndex, OrderingType))
    End Sub

    ''' <summary>
    ''' Runs a user action: a LogSavedException shows its message with the default error, any other
    ''' error is logged first and shown as the default error.
    ''' </summary>
    Private Shared Sub ShowError(ByVal oAction As Action)
        Try
            oAction()
        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so it is only shown. Nothing escapes to
            ' the event that started the action.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Other errors are logged before the message, so the log holds the original exception.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

End Class
