' A paging wrapper around a Syncfusion grid: Previous/Next buttons, a "page X of Y" label, a
' record-count label and header-click ordering. The control never loads rows itself. It keeps the
' current page, total pages, rows per page and the ordering column and direction, and raises
' PreviousPage, NextPage, OrderByColumn and RowsPerPageChanged so the host can fetch the matching
' rows and report the total through RegisterCount. Every setter, resize and grid notification goes
' through RefreshCurrentPageLabel, which recomputes page counts, label text and button states from
' the shared fields. Other grid events are forwarded unchanged, and language, display-mode and
' color changes are passed down to the child controls.
Imports System.Windows.Forms
Imports System.Drawing
Imports Generic.Log
Public Class WinPaginationDataGrid
    Inherits System.Windows.Forms.UserControl
    Implements Generic.Resources.IMultiLanguage
    Implements IMultiModeDisplayable
    Implements IColorChanged
    Private m_iCurrentPageNum As Integer
    Private m_iTotalPages As Integer
    ''' <summary>
    ''' Number of data rows that fit on one page. The height calculation in RefreshCurrentPageLabel
    ''' only runs when RegisterCount is set, and every refresh raises values below 1 to 1.
    ''' </summary>
    Private m_iRowsPerPage As Integer
    Private m_iCurrentTopRow As Integer
    ''' <summary>
    ''' Total number of records across all pages, supplied by the host. Together with m_iRowsPerPage
    ''' it determines m_iTotalPages.
    ''' </summary>
    Private m_iRegisterCount As Integer
    ''' <summary>
    ''' Grid column index of the sorted column. Column 0 is the header column, so data column n is
    ''' grid column n + 1; Grid_CellClick and OrderingColumnName both subtract 1.
    ''' </summary>
    Private m_iOrderingColumn As Integer
    Private m_iOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering
    Private m_sResourceKeyForPageText As String
    Private m_sResourceKeyForOfText As String
    Private m_sResourceKeyForRegistersText As String
    ''' <summary>
    ''' These three parts start with English defaults and are replaced only when ChangeLanguage
    ''' finds a non-empty resource key.
    ''' </summary>
    Private m_sFirstLabelPart As String 'Es la primera parte, la que incicia con "Page"
    Private m_sSecondLabelPart As String 'La parte que comienza con "of"
    Private m_sRegisterLabelText As String
    Private m_bRecalculatePages As Boolean
    

    ''' <summary>
    ''' Raised after the page number has moved. It carries the new page and the current ordering so
    ''' that a handler can fetch exactly that slice of data.
    ''' </summary>
    Public Event PreviousPage(ByVal sender As Object, ByVal iPageNum As Integer, ByVal colIndex As Integer, ByVal OrderingType As Generic.ServiceComponents.Utilities.DataOrdering)
    Public Event NextPage(ByVal sender As Object, ByVal iPageNum As Integer, ByVal colIndex As Integer, ByVal OrderingType As Generic.ServiceComponents.Utilities.DataOrdering)
    Public Event RowsPerPageChanged(ByVal sender As Object, ByVal iRowsPerPage As Integer)

    Public Event PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
    Public Event CellClick(ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
    Public Event OrderByColumn(ByVal sender As Object, ByVal colName As String, ByVal colIndex As Integer, ByVal OrderingType As Generic.ServiceComponents.Utilities.DataOrdering)
    Public Event CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As ControlEventArgs)
    Public Event CurrentCellValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    Public Event DeletedRows(ByVal sender As Object, ByVal oArrayListDeletedIndexes As System.Collections.ArrayList)
    Public Event RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)
    Public Event RowClick(ByVal sender As Object, ByVal dRow As System.Data.DataRow)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The control starts on page 0 or 1, so going back is never possible at construction.
        ' RefreshCurrentPageLabel recomputes this state later.
        buttonPrevious.Enabled = False
        m_sFirstLabelPart = "Page "
        m_sSecondLabelPart = " of "
        m_sRegisterLabelText = " registers"

        Grid.VScrollBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridScrollbarMode)
        Grid.ThemesEnabled = True
        Grid.AllowDragSelectedCols = True
        m_bRecalculatePages = True

    End Sub

    Public WriteOnly Property ResourceKeyForPreviousButtonText() As String
        Set(ByVal Value As String)
            buttonPrevious.ResourceKeyForText = Value
        End Set
    End Property

    Public WriteOnly Property ResourceKeyForNextButton() As String
        Set(ByVal Value As String)
            buttonNext.ResourceKeyForText = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the key is stored here. The label text changes on the next ChangeLanguage call, not
    ''' when this setter runs.
    ''' </summary>
    Public WriteOnly Property ResourceKeyForPageText() As String
        Set(ByVal Value As String)
            m_sResourceKeyForPageText = Value
        End Set
    End Property

    Public WriteOnly Property ResourceKeyForOfText() As String
        Set(ByVal Value As String)
            m_sResourceKeyForOfText = Value
        End Set
    End Property

    Public WriteOnly Property ResourceKeyForRegistersText() As String
        Set(ByVal Value As String)
            m_sResourceKeyForRegistersText = Value
        End Set
    End Property

    Public Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool) Implements Generic.Resources.IMultiLanguage.ChangeLanguage
        Try
            Grid.ChangeLanguage(oMultiLanguage)
            buttonNext.ChangeLanguage(oMultiLanguage)
            buttonPrevious.ChangeLanguage(oMultiLanguage)

            ' An empty or missing key leaves the current text in place, so a control with no keys
            ' keeps the English defaults in every language.
            If Not m_sResourceKeyForPageText Is Nothing AndAlso m_sResourceKeyForPageText <> "" Then
                m_sFirstLabelPart = Generic.Resources.ResourcesPool.GetString(m_sResourceKeyForPageText)
            End If

            If Not m_sResourceKeyForOfText Is Nothing AndAlso m_sResourceKeyForOfText <> "" Then
                m_sSecondLabelPart = Generic.Resources.ResourcesPool.GetString(m_sResourceKeyForOfText)
            End If
            If Not m_sResourceKeyForRegistersText Is Nothing AndAlso m_sResourceKeyForRegistersText <> "" Then
                m_sRegisterLabelText = Generic.Resources.ResourcesPool.GetString(m_sResourceKeyForRegistersText)
            End If

            ' False keeps the current rows-per-page value; only the label text and the button
            ' states are rebuilt with the new strings.
            RefreshCurrentPageLabel(False)

        Catch oLogException As Generic.Log.LogSavedException
            ' Error pattern used throughout this class: a LogSavedException has already been
            ' logged and is rethrown as is. Any other exception is written to the remote log once
            ' and replaced by a LogSavedException, so callers higher up do not log it again.
            Throw oLogException
        Catch oException As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oException)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Public Sub ChangeDisplayMode(ByVal iMode As DisplayModes) Implements IMultiModeDisplayable.ChangeDisplayMode
        Grid.ChangeDisplayMode(iMode)
    End Sub

    Public Property ShowHandCursor() As Boolean
        Get
            Return Grid.ShowHandCursor
        End Get
        Set(ByVal Value As Boolean)
            Grid.ShowHandCursor = Value
        End Set
    End Property

    Public Property RegisterCount() As Integer
        Get
            Return m_iRegisterCount
        End Get
        Set(ByVal Value As Integer)
            Try
                m_iRegisterCount = Value
                ' This is the only call that passes True, so rows per page is recalculated from
                ' the grid height every time the host reports a new record total.
                RefreshCurrentPageLabel(True)
            Catch oLogException As Generic.Log.LogSavedException
                Throw oLogException
            Catch oException As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oException)
                Throw New Generic.Log.LogSavedException
            End Try
        End Set
    End Property

    Public ReadOnly Property NumberOfPages() As Integer
        Get
            Return m_iTotalPages
        End Get
    End Property

    Public Property RowsPerPage() As Integer
        Get
            Return m_iRowsPerPage
        End Get
        Set(ByVal Value As Integer)
            Try
                m_iRowsPerPage = Value
                ' The value is kept as given, except that values of 0 or less become 1. The
                ' refresh does not recalculate it from the grid height, so it holds until
                ' RegisterCount is set again.
                RefreshCurrentPageLabel(False)
            Catch oLogException As Generic.Log.LogSavedException
                Throw oLogException
            Catch oException As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oException)
                Throw New Generic.Log.LogSavedException
            End Try
        End Set
    End Property

    Public Property CurrentPage() As Integer
        Get
            Return m_iCurrentPageNum
        End Get
        Set(ByVal Value As Integer)
            ' No range check is made here. Callers must keep the value between 1 and
            ' NumberOfPages. The refresh only turns 0 into 1 when there are records, and forces 0
            ' when there are none.
            m_iCurrentPageNum = Value
            RefreshCurrentPageLabel(False)
        End Set
    End Property

    Public Property OrderingColumn() As Integer
        Get
            Return m_iOrderingColumn
        End Get
        Set(ByVal Value As Integer)
            m_iOrderingColumn = Value
        End Set
    End Property

    Public ReadOnly Property OrderingColumnName() As String
        Get
            ' Indexes InternalColumns with the grid column index less 1, the same offset
            ' used in Grid_CellClick.
            Return Grid.Binder.InternalColumns.Item(m_iOrderingColumn - 1).MappingName
        End Get
    End Property

    Public Property OrderingDirection() As Generic.ServiceComponents.Utilities.DataOrdering
        Get
            Return m_iOrderingDirection
        End Get
        Set(ByVal Value As Generic.ServiceComponents.Utilities.DataOrdering)
            m_iOrderingDirection = Value
        End Set
    End Property

    Private Sub buttonPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonPrevious.Click
        Try
            ' On page 1 nothing changes, but PreviousPage is still raised below with the same page
            ' number.
            If m_iCurrentPageNum > 1 Then
                m_iCurrentPageNum -= 1
                If m_iCurrentPageNum = 1 Then
                    buttonPrevious.Enabled = False
                End If
                ' After stepping back, Next is usable again whenever a later page exists.
                If m_iCurrentPageNum < m_iTotalPages Then
                    buttonNext.Enabled = True
                End If
            End If
            RaiseEvent PreviousPage(Me, m_iCurrentPageNum, m_iOrderingColumn, m_iOrderingDirection)
            RefreshCurrentPageLabel(False)
        Catch oLogExc As Generic.Log.LogSavedException
            Throw oLogExc
        Catch oEx As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub buttonNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonNext.Click
        Try
            ' On the last page nothing changes, but NextPage is still raised with the unchanged
            ' page number.
            If m_iCurrentPageNum < m_iTotalPages Then
                m_iCurrentPageNum += 1
                If m_iCurrentPageNum = m_iTotalPages Then
                    buttonNext.Enabled = False
                End If
                If m_iCurrentPageNum > 1 Then
                    buttonPrevious.Enabled = True
                End If
            End If
            RaiseEvent NextPage(Me, m_iCurrentPageNum, m_iOrderingColumn, m_iOrderingDirection)
            RefreshCurrentPageLabel(False)
        Catch oLogExc As Generic.Log.LogSavedException
            Throw oLogExc
        Catch oEx As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub WinPaginationDataGrid_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim iOriginalRowsPerPage As Integer
        Try
            ' With False, the refresh can only change m_iRowsPerPage through the clamp from 0 or
            ' less to 1. The comparison therefore raises RowsPerPageChanged only in that case.
            iOriginalRowsPerPage = m_iRowsPerPage
            Me.RefreshCurrentPageLabel(False)
            If m_iRowsPerPage <> iOriginalRowsPerPage Then
                RaiseEvent RowsPerPageChanged(Me, m_iRowsPerPage)
            End If

        Catch oLogException As Generic.Log.LogSavedException
            Throw oLogException
        Catch oException As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oException)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub Grid_TopRowChanged(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowColIndexChangedEventArgs) Handles Grid.TopRowChanged
        Try
            Me.RefreshCurrentPageLabel(False)
        Catch oLogException As Generic.Log.LogSavedException
            Throw oLogException
        Catch oException As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oException)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub Grid_DataBound() Handles Grid.DataBound
        Try
            Me.RefreshCurrentPageLabel(False)

        Catch oLogException As Generic.Log.LogSavedException
            Throw oLogException
        Catch oException As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oException)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub RefreshCurrentPageLabel(ByVal bRecalculateRowsPerPage As Boolean)
        Dim oLabelLabelTextBuilder As New System.Text.StringBuilder(60)

        Try
            ' Cálculo del total de filas que puede tener una página del grid.
            If bRecalculateRowsPerPage Then
                ' Si está definido el "EnableAddNew", se debe de restar una fila más (la de insertar)
                If Grid.EnableAddNew Then
                    ' Worked example: grid height 400, header row 25, data row 25 gives
                    ' (400-25)/25 = 15. Subtracting 1.5 gives 13.5, and CInt rounds half to even,
                    ' so 14 rows. With EnableAddNew, 15-2.5 = 12.5 rounds to 12, which leaves room
                    ' for the insert row.
                    m_iRowsPerPage = CInt(((Me.Grid.Height - Me.Grid.GetRowHeight(0)) / Me.Grid.GetRowHeight(1)) - 2.5)
                Else
                    m_iRowsPerPage = CInt(((Me.Grid.Height - Me.Grid.GetRowHeight(0)) / Me.Grid.GetRowHeight(1)) - 1.5)
                End If
            End If
            If m_iRowsPerPage <= 0 Then
                m_iRowsPerPage = 1
            End If

            ' An empty result set shows page 0. Any records bring a page number of 0 up to 1 so
            ' the label never reads "Page 0" while data exists.
            If m_iRegisterCount = 0 Then
                m_iCurrentPageNum = 0
            ElseIf m_iCurrentPageNum = 0 Then
                m_iCurrentPageNum = 1
            End If

            ' Example: 95 records at 14 rows per page gives 95/14 = 6.79, which rounds up to 7
            ' pages. A count of 0 gives 0 pages.
            Me.m_iTotalPages = CInt(System.Math.Ceiling(Me.m_iRegisterCount / m_iRowsPerPage))


            oLabelLabelTextBuilder.Length = 0
            ' With the default parts this produces "Page  3  of 7." with doubled spaces, because
            ' the defaults already include the spaces that are added here.
            oLabelLabelTextBuilder.Append(Me.m_sFirstLabelPart & " ")
            oLabelLabelTextBuilder.Append(Me.m_iCurrentPageNum.ToString)
            oLabelLabelTextBuilder.Append(" " & m_sSecondLabelPart)
            oLabelLabelTextBuilder.Append(Me.m_iTotalPages.ToString)
            oLabelLabelTextBuilder.Append(".")
            oWinLabelCurrentPage.Text = oLabelLabelTextBuilder.ToString

            oLabelLabelTextBuilder.Length = 0
            oLabelLabelTextBuilder.Append(Me.m_iRegisterCount.ToString)
            oLabelLabelTextBuilder.Append(" " & m_sRegisterLabelText)
            oLabelLabelTextBuilder.Append(".")
            oWinLabelRegisterCount.Text = oLabelLabelTextBuilder.ToString

            ' Previous is disabled on page 0 or 1, and Next is enabled only when more than one
            ' page exists. From page 2 on, Previous is enabled and Next is disabled only when the
            ' page equals the total exactly.
            If m_iCurrentPageNum < 2 Then
                buttonPrevious.Enabled = False
                If m_iTotalPages > 1 Then
                    buttonNext.Enabled = True
                Else
                    buttonNext.Enabled = False
                End If
            Else
                buttonPrevious.Enabled = True
                If (m_iCurrentPageNum = m_iTotalPages) Then
                    buttonNext.Enabled = False
                Else
                    buttonNext.Enabled = True
                End If
            End If
            ' The label and buttons above already show page 0 for an empty set. The stored value
            ' becomes 1 afterwards, and the next refresh sets it back to 0 for as long as the
            ' count stays zero.
            If m_iCurrentPageNum = 0 Then m_iCurrentPageNum = 1

        Catch oLogException As Generic.Log.LogSavedException
            Throw oLogException
        Catch oException As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oException)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#Region " Pintado de las cabeceras de columna "

    Private Sub Grid_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles Grid.PrepareViewStyleInfo
        Try
            ' The host handler runs first. The header styling below then overwrites CellType and
            ' Tag for the ordered column, so the sort indicator always reflects m_iOrderingColumn.
            RaiseEvent PrepareViewStyleInfo(sender, e)

            ' Only the header cell of the ordered column is changed. Any direction other than
            ' Ascending is drawn as Descending.
            If e.RowIndex = 0 AndAlso e.ColIndex = Me.m_iOrderingColumn Then
                e.Style.CellType = "ColumnHeaderCell"
                If Me.m_iOrderingDirection = Generic.ServiceComponents.Utilities.DataOrdering.Ascending Then
                    e.Style.Tag = System.ComponentModel.ListSortDirection.Ascending
                Else
                    e.Style.Tag = System.ComponentModel.ListSortDirection.Descending
                End If
            End If

        Catch oLogException As Generic.Log.LogSavedException
            Throw oLogException
        Catch oException As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oException)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub Grid_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles Grid.CellClick
        Try
            If e.RowIndex = 0 Then
                ' Clicks on the corner header cell (column 0) are ignored. It has no data column,
                ' so no reordering is done.
                If e.ColIndex < 1 Then Exit Sub
                'Cuando se hace un click encima de la fila de las cabeceras, es para que se reordene la malla.
                If e.ColIndex = m_iOrderingColumn Then
                    If m_iOrderingDirection = Generic.ServiceComponents.Utilities.DataOrdering.Ascending Then
                        m_iOrderingDirection = Generic.ServiceComponents.Utilities.DataOrdering.Descending
                    Else
                        m_iOrderingDirection = Generic.ServiceComponents.Utilities.DataOrdering.Ascending
                    End If
                Else
                    m_iOrderingColumn = e.ColIndex
                    m_iOrderingDirection = Generic.ServiceComponents.Utilities.DataOrdering.Ascending
                End If

                Dim oDataTable As System.Data.DataTable
                Dim sColName As String

                ' Assumes the binder's DataSource is a DataTable whose columns match the grid's
                ' data columns in order. Grid column n maps to table column n - 1.
                oDataTable = Grid.Binder.DataSource

                sColName = oDataTable.Columns(e.ColIndex - 1).ColumnName
                RaiseEvent OrderByColumn(Me, sColName, e.ColIndex, m_iOrderingDirection)

                ' A new ordering always restarts at page 1. The reset happens after OrderByColumn
                ' has been raised, so handlers see the old page number if they read CurrentPage.
                m_iCurrentPageNum = 1
                RefreshCurrentPageLabel(False)

            Else
                ' Only clicks outside the header row reach the host as CellClick.
                RaiseEvent CellClick(e)
            End If
        Catch oLogException As Generic.Log.LogSavedException
            Throw oLogException
        Catch oException As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oException, sender.ToString, e.ToString)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub Grid_CurrentCellActivating(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellActivatingEventArgs) Handles Grid.CurrentCellActivating
        Try
            ' In a read-only grid, activation is moved to column 0 so that no data cell becomes
            ' current.
            If Grid.Model.ReadOnly Then
                e.ColIndex = 0
            End If
        Catch oLogException As Generic.Log.LogSavedException
            Throw oLogException
        Catch oException As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oException)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub Grid_CurrentCellValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Grid.CurrentCellValidating
        ' The CancelEventArgs instance is passed through unchanged, so a host handler that sets
        ' Cancel affects the grid's own validation.
        RaiseEvent CurrentCellValidating(sender, e)
    End Sub

    Private Sub Grid_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Grid.CurrentCellControlLostFocus
        RaiseEvent CurrentCellControlLostFocus(sender, e)
    End Sub

    Private Sub Grid_DeletedRows(ByVal sender As Object, ByVal oArrayListIndexes As System.Collections.ArrayList) Handles Grid.DeletedRows
        RaiseEvent DeletedRows(sender, oArrayListIndexes)
    End Sub

    Private Sub Grid_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles Grid.RowInserting
        RaiseEvent RowInserting(sender, e)
    End Sub

    ''' <summary>
    ''' The handler is named for a double-click but is wired to the grid's RowClick event and raises
    ''' this control's RowClick with the clicked DataRow.
    ''' </summary>
    Private Sub Grid_RowDblClick(ByVal sender As Object, ByVal dRow As System.Data.DataRow) Handles Grid.RowClick
        RaiseEvent RowClick(sender, dRow)
    End Sub

#End Region

    Private m_AllowChangeColor As Boolean

    ''' <summary>
    ''' La proiedad indica si se puede cambiar el color.
    ''' </summary>
    ''' <value>True/False</value>
    ''' <returns>True/False</returns>
    Public Property AllowChangeColor() As Boolean
        Get
            Try
                Return m_AllowChangeColor
            Catch oLogException As Generic.Log.LogSavedException
                Throw oLogException
            Catch oException As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oException)
                Throw New Generic.Log.LogSavedException
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                m_AllowChangeColor = Value
            Catch oLogException As Generic.Log.LogSavedException
                Throw oLogException
            Catch oException As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oException, Value)
                Throw New Generic.Log.LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Este metodo cambia el color para la nueva propiedad de usuario para el actual userform o panel donde este contenido el control.
    ''' </summary>
    Public Overridable Sub ChangeColor() Implements IColorChanged.ChangeColor
        Try
            ' The control's own background comes from a fixed RGB string, while the grid takes the
            ' user's form color from ColoresDeUsuario.
            Me.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB("219,233,242")
            Me.Grid.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            ' Only the direct children in Me.Controls are visited. Deeper descendants are reached
            ' only if a child's own ChangeColor passes the call on, and disposed children are
            ' skipped.
            Dim X As IEnumerator = Me.Controls.GetEnumerator()
            Dim oControl As Control
            While X.MoveNext()
                oControl = X.Current
                If GetType(IColorChanged).IsInstanceOfType(oControl) Then
                    If Not oControl.IsDisposed Then
                        DirectCast(oControl, IColorChanged).ChangeColor()
                    End If
                End If
            End While

            ' Repaints once after all children have updated, so the new colors appear together.
            Me.Refresh()
        Catch oLogException As Generic.Log.LogSavedException
            Throw oLogException
        Catch oException As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oException)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


End Class
