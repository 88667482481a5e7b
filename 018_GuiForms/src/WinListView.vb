' Windows Forms list view that shows a DataTable in details view and turns clicked rows back into
' DataRow objects. Bind copies the table, records its column names, fills items and subitems as
' text, sizes or hides columns, then calls ChangeLanguage, which relabels the headers from
' resources using the recorded names. OnClick reads the selected items' text back into new rows
' built on the stored copy's schema and raises ItemDblClick with them. Each member logs unexpected
' exceptions remotely and rethrows them as LogSavedException.
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.Log
Imports System.Text

Public Class WinListView
    Inherits System.Windows.Forms.ListView
    Implements Generic.Resources.IMultiLanguage
    Implements Gui.IToolTipable



#Region "Variables"

    ''' <summary>
    ''' Prepended to a column name to form its header resource key, e.g. column Amount gives key
    ''' TextColumnAmount.
    ''' </summary>
    Private Const m_sResourceColumnTextKeyPrefix As String = "TextColumn"
    ''' <summary>
    ''' Column names in table order, filled by Bind and read by ChangeLanguage; entry i always
    ''' matches header i.
    ''' </summary>
    Private m_oColumnArray As ArrayList

    Private m_bHasImages As Boolean
    ''' <summary>
    ''' Private copy of the last bound table; OnClick builds rows from its schema, and Bind disposes
    ''' it before replacing it.
    ''' </summary>
    Private m_dTableSource As DataTable

    Private m_bShowHandCursor As Boolean

    ''' <summary>
    ''' Held as Object but exposed as a string through CStr in the property getter.
    ''' </summary>
    Private m_sResourceKeyForToolTip As Object

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised from OnClick on every click while a table is bound, carrying one DataRow per selected
    ''' item, or an empty list when nothing is selected.
    ''' </summary>
    Public Event ItemDblClick(ByVal sender As Object, ByVal dRow As ArrayList)
    ''' <summary>
    ''' Column indexes passed to the last Bind, reused by ChangeLanguage; Nothing means no column is
    ''' hidden.
    ''' </summary>
    Private m_oArrayHiddenColumns As ArrayList

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()

        Try
            HoverSelection = False
            ' Details view is needed for the columns and subitems that Bind creates to be
            ' displayed.
            Me.View = Windows.Forms.View.Details
            Me.AllowColumnReorder = True
            Me.FullRowSelect = True
            Me.GridLines = False
            m_oColumnArray = New ArrayList()

            m_bShowHandCursor = False
            Me.BackColor = Color.White
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Properties"

    Public Property ShowHandCursor() As Boolean
        Get
            Try
                Return Me.m_bShowHandCursor
            Catch exLogSaved As LogSavedException
                Throw exLogSaved
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                Me.m_bShowHandCursor = Value

                ' OneClick activation shows the hand cursor over items and HoverSelection selects
                ' the item under the pointer; False restores standard activation.
                If Value = True Then
                    Me.Activation = Windows.Forms.ItemActivation.OneClick
                    Me.HoverSelection = True
                Else
                    Me.Activation = Windows.Forms.ItemActivation.Standard
                    Me.HoverSelection = False
                End If
            Catch exLogSaved As LogSavedException
                Throw exLogSaved
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Public Property ResourceKeyForTooltip() As String Implements Gui.IToolTipable.ResourceKeyForTooltip
        Get
            Try
                Return CStr(Me.m_sResourceKeyForToolTip)
            Catch exLogSaved As LogSavedException
                Throw exLogSaved
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                Me.m_sResourceKeyForToolTip = Value
            Catch exLogSaved As LogSavedException
                Throw exLogSaved
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

#End Region

#Region "Bind section"

    ''' <summary>
    ''' This method "hides" the columns of the listview control
    ''' corresponding to the data columns specified in oArrayHiddenCols.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub Bind(ByVal dSetSource As DataSet, _
   ByVal sTableName As String, ByVal oArrayHiddenCols As ArrayList)

        Try
            ' A table name the DataSet lacks yields Nothing, so the final Bind leaves the list
            ' unchanged.
            Bind(dSetSource.Tables(sTableName), oArrayHiddenCols)

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Public Overloads Sub Bind(ByVal dSetSource As DataSet, _
    ByVal sTableName As String)

        Try
            ' Passing Nothing for the hidden columns shows every column.
            Bind(dSetSource.Tables(sTableName), Nothing)
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Public Overloads Sub Bind(ByVal dTableSource As DataTable)
        Try
            Bind(dTableSource, Nothing)
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Overloads Sub Bind(ByVal dTableSource As DataTable, ByVal oArrayHiddenCols As ArrayList)
        Dim sTemp As String
        Dim intColIndex As Integer
        Dim lvItem As ListViewItem
        Dim intRowIndex As Integer
        Dim dtDate As Date
        Dim bInsideTryBlock As Boolean
        Try

            ' A Nothing table is ignored and the list keeps its current contents.
            If Not (dTableSource Is Nothing) Then
                ' Hidden while rebuilding; the Finally block makes it visible again even if
                ' filling fails.
                Me.Visible = False
                Me.m_oArrayHiddenColumns = oArrayHiddenCols

                m_oColumnArray.Clear()
                Me.Items.Clear()
                Me.Columns.Clear()

                Try
                    bInsideTryBlock = True


                Catch exError As Exception
                    bInsideTryBlock = True
                End Try


                If Not IsNothing(m_dTableSource) Then
                    m_dTableSource.Dispose()
                    m_dTableSource = Nothing
                End If

                ' Copied, so later changes to the caller's table do not alter the rows OnClick
                ' rebuilds.
                m_dTableSource = dTableSource.Copy()

                For intColIndex = 0 To dTableSource.Columns.Count - 1 Step 1
                    m_oColumnArray.Add(dTableSource.Columns(intColIndex).ColumnName)

                    ' Width 1 is temporary; the loop after the rows are filled sets the final
                    ' widths.
                    Me.Columns.Add(dTableSource.Columns(intColIndex).ColumnName, 1, HorizontalAlignment.Left)
                    ' Entries are matched as column indexes, so oArrayHiddenCols must hold
                    ' Integers; e.g. {0, 2} hides the first and third columns.
                    If (oArrayHiddenCols Is Nothing) OrElse (oArrayHiddenCols.IndexOf(intColIndex) = -1) Then
                        If bInsideTryBlock = False Then
                        End If
                    Else
                        Me.Columns.Item(intColIndex).Width = 0
                    End If
                Next

                ' Column 0 becomes the item text and the remaining columns its subitems, so
                ' subitem j lines up with table column j, which OnClick relies on.
                For intRowIndex = 0 To dTableSource.Rows.Count - 1 Step 1
                    ' DateTime values are shown as dd/MM/yyyy, DBNull as empty text, and anything
                    ' else through implicit string conversion; OnClick reverses these same rules.
                    If GetType(DateTime).IsInstanceOfType(dTableSource.Rows(intRowIndex).Item(0)) Then
                        dtDate = dTableSource.Rows(intRowIndex).Item(0)
                        sTemp = dtDate.ToString("dd/MM/yyyy")
                    ElseIf GetType(DBNull).IsInstanceOfType(dTableSource.Rows(intRowIndex).Item(0)) Then
                        sTemp = ""
                    Else
                        sTemp = dTableSource.Rows(intRowIndex).Item(0)
                    End If

                    lvItem = Me.Items.Add(sTemp)

                    For intColIndex = 1 To dTableSource.Columns.Count - 1
                        If GetType(DateTime).IsInstanceOfType(dTableSource.Rows(intRowIndex).Item(intColIndex)) Then
                            dtDate = dTableSource.Rows(intRowIndex).Item(intColIndex)
                            sTemp = dtDate.ToString("dd/MM/yyyy")
                        ElseIf GetType(DBNull).IsInstanceOfType(dTableSource.Rows(intRowIndex).Item(intColIndex)) Then
                            sTemp = ""
                        Else
                            sTemp = dTableSource.Rows(intRowIndex).Item(intColIndex)
                        End If
                        lvItem.SubItems.Add(sTemp)
                    Next
                Next

                For intColIndex = 0 To dTableSource.Columns.Count - 1 Step 1
                    If (oArrayHiddenCols Is Nothing) OrElse (oArrayHiddenCols.IndexOf(intColIndex) = -1) Then
                        ' Width -1 sizes a visible column to its widest item text once all rows
                        ' exist; hidden columns get width 0.
                        Me.Columns.Item(intColIndex).Width = -1
                    Else
                        Me.Columns.Item(intColIndex).Width = 0
                    End If
                Next

                Me.Visible = True
                ' Headers can only be localized after the columns exist, so this call must follow
                ' the column loops.
                Me.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
            End If

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            ' Adds the parent control's name to the log entry when the list sits inside a
            ' container.
            If Not (Me.Parent Is Nothing) Then
                SaveErrorInRemoteLogFile(ex, Me.Parent.Name)
            Else
                SaveErrorInRemoteLogFile(ex)
            End If

            Throw New LogSavedException
        Finally
            If Not (dTableSource Is Nothing) Then
                Me.Visible = True
            End If
        End Try

    End Sub

#End Region

#Region "ChangeLanguage Section"

    ''' <summary>
    ''' Sets each header to the resource text for prefix plus column name, looked up through
    ''' ResourcesPool.GetString, and keeps the column widths Bind chose.
    ''' </summary>
    Public Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool) Implements Generic.Resources.IMultiLanguage.ChangeLanguage

        Dim intColIndex As Integer
        Dim oStringBuilderTextColumn As StringBuilder
        Dim sTemp As String
        Dim sResourceKey As String
        Dim bInsideTryBlock As Boolean

        Try
            Me.Visible = False

            Try
                bInsideTryBlock = True
            Catch exError As Exception
                bInsideTryBlock = True
            End Try

            ' Before any Bind the name list is empty, so only the visibility toggle happens.
            If m_oColumnArray.Count > 0 Then

                oStringBuilderTextColumn = New StringBuilder(128)
                For intColIndex = 0 To m_oColumnArray.Count - 1
                    ' The builder is cleared and reused for each column's key.
                    oStringBuilderTextColumn.Remove(0, oStringBuilderTextColumn.Length)
                    oStringBuilderTextColumn.Insert(0, m_sResourceColumnTextKeyPrefix)
                    oStringBuilderTextColumn.Append(m_oColumnArray(intColIndex))
                    sResourceKey = oStringBuilderTextColumn.ToString()
                    sTemp = ResourcesPool.GetString(sResourceKey)
                    ' A missing or empty resource falls back to the raw column name, e.g. no
                    ' TextColumnAmount entry leaves the header reading Amount.
                    If (Not (sTemp Is Nothing)) AndAlso (sTemp <> "") Then
                        Me.Columns(intColIndex).Text = sTemp
                    Else
                        Me.Columns(intColIndex).Text = CType(m_oColumnArray(intColIndex), String)
                    End If
                    If (m_oArrayHiddenColumns Is Nothing) OrElse (m_oArrayHiddenColumns.IndexOf(intColIndex) = -1) Then
                        If bInsideTryBlock = False Then
                        End If
                    End If
                Next
            End If

            Me.Visible = True

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

#End Region

    Private Sub AdjustColumnWidths()
        Dim intColIndex As Integer
        Dim intWidth As Integer
        Try

            Me.Visible = False
            intWidth = 0

            For intColIndex = 0 To Me.Columns.Count - 1 Step 1
                intWidth += Me.Columns.Item(intColIndex).Width
            Next

            If intWidth > Me.Width - (Me.Columns.Count * 2) Then
                For intColIndex = 0 To Me.Columns.Count - 1 Step 1
                    Me.Columns.Item(intColIndex).Width =
                    ((Me.Width - (Me.Columns.Count * 2)) * _
                    Me.Columns.Item(intColIndex).Width) / intWidth
                Next
            End If

            Me.Visible = True

        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' This method is called when the list is clicked; this generates an ItemDblClick event
    ''' and returns the data associated to the selected items.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        Dim intI, intJ As Integer
        Dim dRowArray As New ArrayList
        Dim dRow As DataRow

        Try
            ' Base Click handlers run before the rows are built and the event is raised.
            MyBase.OnClick(e)

            ' Before the first Bind there is no schema, so clicks raise no event.
            If Not IsNothing(m_dTableSource) Then
                For intI = 0 To SelectedItems.Count - 1
                    ' NewRow only borrows the copy's schema; the row is never added to the table.
                    dRow = m_dTableSource.NewRow()
                    For intJ = 0 To SelectedItems(intI).SubItems.Count - 1
                        ' Text is parsed back by the rules Bind used to write it: dd/MM/yyyy
                        ' dates, and empty text becomes DBNull.
                        If m_dTableSource.Columns(intJ).DataType.FullName = "System.DateTime" Then
                            If SelectedItems(intI).SubItems(intJ).Text = "" Then
                                dRow(intJ) = DBNull.Value
                            Else
                                ' Nothing as provider means the current culture; text not in
                                ' dd/MM/yyyy throws FormatException, which is logged and rethrown.
                                dRow(intJ) = DateTime.ParseExact(SelectedItems(intI).SubItems(intJ).Text, "dd/MM/yyyy", Nothing)
                            End If
                        Else
                            ' String columns keep empty text as an empty string, so a DBNull shown
                            ' as empty comes back as "" rather than DBNull.
                            If m_dTableSource.Columns(intJ).DataType.FullName = "System.String" Then
                                dRow(intJ) = SelectedItems(intI).SubItems(intJ).Text
                            ElseIf SelectedItems(intI).SubItems(intJ).Text = "" Then
                                dRow(intJ) = DBNull.Value
                            Else
                                ' Other types rely on the DataRow converting the text to the
                                ' column type; text that does not convert throws, and the error is
                                ' logged.
                                dRow(intJ) = SelectedItems(intI).SubItems(intJ).Text
                            End If
                        End If
                    Next
                    dRowArray.Add(dRow)
                Next

                RaiseEvent ItemDblClick(Me, dRowArray)
            End If
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
