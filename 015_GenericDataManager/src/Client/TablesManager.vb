' Hosts a designer component that configures and drives a table-editing form. Callers register
' tables and columns, which are kept in a TablesManagerData instance, set permissions and options,
' and then call GetForm or ShowDialog to build a FormTablesManager. ConfigurateDataGrid fetches
' one page of rows through TablesManagerServer, keys the table by the configured primary-key
' columns, binds it to the grid and applies per-column formatting through FormatColumns. With
' logic delete on, the fetched table is split into a current-rows table and a deleted-rows table,
' each row carrying an Original_Row index back to the source, and ActualizaDatosTabla copies
' edited or added rows back. InitForm must run before the grid methods, because it creates the
' form, picks the grid and fills the hidden-column and key lists they read. Every method logs
' unexpected exceptions remotely and rethrows them as LogSavedException, and it passes
' already-logged ones through unchanged.
Option Explicit On

Imports Generic.Log
Imports Gui
Imports Generic.ServiceComponents
Imports Gui.Forms
Imports Generic.Resources
Imports System.ComponentModel

Namespace Client
''' <summary>
'''Control that manage tables
''' </summary>
''' <remarks></remarks>
Public Class TablesManager
    Inherits System.ComponentModel.Component
    Implements Generic.Resources.IMultiLanguage

#Region "Declaraciones"

    ''' <summary>
    ''' Stays Nothing until InitForm runs, and each InitForm call replaces it with a new form. The
    ''' permission setters and ChangeLanguage test it before touching the form or the grid.
    ''' </summary>
    Private m_frmTablesManager As FormTablesManager

    'Name of datatable containing result
    Const m_sDataSetTableName As String = "TablesManagerTable"

    'Bool Array to know witch columns on form are need to be Hidden
    Friend m_bHiddens() As Boolean

    'To know witch columns on form must be visible at start, and must not be
    Friend m_bVisibleAll() As Boolean

    'To show magenta and Clave primaria show that columns was a PK
    Friend m_PrimaryKeys As ArrayList

    ''' <summary>
    ''' Both lists hold integer positions in Columns, not aliases: columns flagged IsIdentity and
    ''' columns flagged SetDefaultValue. InitForm fills them, and Reset replaces them with empty
    ''' lists.
    ''' </summary>
    Friend m_IdentityColumns As ArrayList
    Friend m_CopyValuesColumns As ArrayList

    'Aplication on grid
    Private WithEvents oGrid As WinDataGrid

    'Save user configuration
    Friend oTablesManagerData As TablesManagerData

    'Set if data has changed
    Friend m_bHasChanged As Boolean

    'Arraylist of tables
    Friend Tables As SortedList

    ''' <summary>
    ''' The position of each TablesManagerColumn in this list is treated as the same position in the
    ''' grid's bound columns and in m_bHiddens. The MasterTables setter, ReBindOneTable and the hide
    ''' loop in FormatColumns all rely on that order matching.
    ''' </summary>
    Public Columns As ArrayList

    'Arraylists for Filter only 
    Friend TablesOnlyForFilter As ArrayList
    ''' <summary>
    ''' Tables, TablesOnlyForFilter, Columns and ColumnsOnlyForFilter are taken from
    ''' oTablesManagerData in Reset. They refer to the collections it held at that moment.
    ''' </summary>
    Friend ColumnsOnlyForFilter As ArrayList

    ''' <summary>
    ''' Both tables stay Nothing unless logic delete is on. They are declared WithEvents so that the
    ''' RowChanged handler follows whichever table UpdateDataViews assigns.
    ''' </summary>
    Friend WithEvents m_dTableCurrentRows As DataTable
    Friend WithEvents m_dTableDeletedRows As DataTable

#End Region

#Region "Constructor Y Dispose"
    ''' <summary>
    ''' Shared by both constructors. oTablesManagerData must exist before Reset, because Reset
    ''' resets it and then reads its collections.
    ''' </summary>
    Private Sub CommonInit()
        Try

            oTablesManagerData = New TablesManagerData

            ' Turns on the RowChanged handler's work. UpdateDataViews switches it off while it
            ' fills the views.
            m_bDoRowChange = True
            m_bCheckEndDate = False

            Reset()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new instance of the TablesManager component
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal Container As IContainer)
        ' MyClass.New runs this class's own parameterless constructor, so initialisation happens
        ' once. Adding the component to the container means that disposing the container also
        ' disposes it.
        MyClass.New()
        Container.Add(Me)
    End Sub
    ''' <summary>
    ''' Create a new instance of a TablesManager component
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        CommonInit()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The designer container is disposed only on an explicit Dispose, not from a finalizer.
        ' The base Component is told in both cases.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de componentes
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub
#End Region

#Region "Proiedades"

    ''' <summary>
    ''' Passed to the form as ResourceKeyForText when InitForm builds it. Changing it later does not
    ''' retitle a form that already exists.
    ''' </summary>
    Private m_sResourceKeyForTitle As String
    <System.ComponentModel.Category("TablesManager Configuration"), _
    System.ComponentModel.Description("width of the form.")> _
    Public Property ResourceKeyForTitle() As String
        Get
            Return m_sResourceKeyForTitle
        End Get
        Set(ByVal Value As String)
            m_sResourceKeyForTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' Has no setter. InitForm stores the key given to GetForm or ShowDialog, and
    ''' ConfigurateDataGrid then uses it for both server calls.
    ''' </summary>
    Private m_sDBProviderKey As String
    <System.ComponentModel.Category("TablesManager Configuration"), _
    System.ComponentModel.Description("Provider Key to access DB.")> _
    Public ReadOnly Property DBProviderKey() As String
        Get
            Return m_sDBProviderKey
        End Get
    End Property

    ''' <summary>
    ''' Width and Height are copied to the form only in InitForm. They stay 0 if never set.
    ''' </summary>
    Private m_iWidth As Integer
    <System.ComponentModel.Category("TablesManager Configuration"), _
    System.ComponentModel.Description("width of the form.")> _
    Public Property Width() As Integer
        Get
            Return m_iWidth
        End Get
        Set(ByVal Value As Integer)
            m_iWidth = Value
        End Set
    End Property

    Private m_iHeight As Integer
    <System.ComponentModel.Category("TablesManager Configuration"), _
    System.ComponentModel.Description("height of the form.")> _
    Public Property Height() As Integer
        Get
            Return m_iHeight
        End Get
        Set(ByVal Value As Integer)
            m_iHeight = Value
        End Set
    End Property

    Private m_bEnabled As Boolean = True
    <System.ComponentModel.Category("TablesManager Configuration"), _
    System.ComponentModel.Description("Sets if user can modify data."), _
    System.ComponentModel.DefaultValue(True)> _
    Public Property Enabled() As Boolean
        Get
            Return m_bEnabled
        End Get
        Set(ByVal Value As Boolean)
            ' The order matters when disabling. While m_bEnabled is still True, CanTablesManager =
            ' False switches off delete, modify and insert. Setting m_bEnabled = False afterwards
            ' makes the individual setters ignore further changes.
            CanTablesManager = Value

            m_bEnabled = Value
        End Set
    End Property

    Private m_bCanInsert As Boolean = True
    'Set if this can insert rows
    <System.ComponentModel.Category("TablesManager Configuration"), _
    System.ComponentModel.Description("Sets if user can insert new rows."), _
    System.ComponentModel.DefaultValue(True)> _
    Public Property CanInsert() As Boolean
        Get
            Return m_bCanInsert
        End Get
        Set(ByVal Value As Boolean)
            ' While the component is disabled the new value is dropped, so the flag keeps what it
            ' had.
            If m_bEnabled Then
                m_bCanInsert = Value

                ' Before a form exists, only the flag is stored. ConfigurateDataGrid copies it to
                ' the grid later.
                If Not m_frmTablesManager Is Nothing Then
                    oGrid.Binder.EnableAddNew = m_bCanInsert
                    EnableDisableButtons()
                End If
            End If
        End Set
    End Property

    Private m_bCanDelete As Boolean = True
    'Set if this can delete rows
    <System.ComponentModel.Category("TablesManager Configuration"), _
    System.ComponentModel.Description("Sets if user can delete rows."), _
    System.ComponentModel.DefaultValue(True)> _
    Public Property CanDelete() As Boolean
        Get
            Return m_bCanDelete
        End Get
        Set(ByVal Value As Boolean)
            If m_bEnabled Then
                m_bCanDelete = Value

                If Not m_frmTablesManager Is Nothing Then
                    oGrid.Binder.EnableRemove = m_bCanDelete
                    EnableDisableButtons()
                End If
            End If
        End Set
    End Property

    Private m_bCanModify As Boolean = True
    'Set if this can modify rows
    <System.ComponentModel.Category("TablesManager Configuration"), _
    System.ComponentModel.Description("Sets if user can modify data."), _
    System.ComponentModel.DefaultValue(True)> _
    Public Property CanModify() As Boolean
        Get
            Return m_bCanModify
        End Get
        Set(ByVal Value As Boolean)
            If m_bEnabled Then
                m_bCanModify = Value

                If Not m_frmTablesManager Is Nothing Then
                    oGrid.Binder.EnableEdit = m_bCanModify
                    EnableDisableButtons()
                End If

            End If
        End Set
    End Property

    <System.ComponentModel.Description("Sets if user can change rows(modify,insert and delete rows.)"), _
    System.ComponentModel.Category("TablesManager Configuration"), _
    System.ComponentModel.DefaultValue(True)> _
    Public Property CanTablesManager() As Boolean
        Get
            ' True only when all three permissions are granted. For example, CanInsert = False
            ' alone makes this False.
            Return (m_bCanDelete AndAlso m_bCanModify AndAlso m_bCanInsert)
        End Get
        Set(ByVal Value As Boolean)
            ' Assigns through the three properties rather than the fields, so the m_bEnabled guard
            ' and the grid and button updates apply to each one.
            CanDelete = Value
            CanModify = Value
            CanInsert = Value
        End Set
    End Property

    Private m_dSetMasterTables As DataSet
    ''' <summary>
    ''' DataSet that have the master tables related with principal table.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <System.ComponentModel.Description("DataSet that have the master tables related with principal table."), _
    System.ComponentModel.Category("TablesManager Configuration")> _
    Public Property MasterTables() As DataSet
        Get
            Return m_dSetMasterTables
        End Get
        Set(ByVal Value As DataSet)
            Try
                'Esta asignación debe hacerse antes de iterar por las columnas (Columns), 
                'ya que el reenlace de alguna celda hace referencia a esta variable
                '(lo cual provoca error)
                m_dSetMasterTables = Value
                ' Runs only when both master tables and Columns exist. Each foreign-key column's
                ' master table, looked up by ForeignTableName, is bound to the grid column at the
                ' same position.
                If Not m_dSetMasterTables Is Nothing AndAlso Not Columns Is Nothing Then

                    'Para todos los campos que tienen en FK hacer el ChangeStyles!!
                    For i As Integer = 0 To (Columns.Count - 1) Step 1
                        Dim oColum As TablesManagerColumn = DirectCast(Columns.Item(i), TablesManagerColumn)
                        If oColum.ForeignKey Then
                            ReBindOneTable(MasterTables.Tables(oColum.ForeignTableName), i)
                        End If
                    Next
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Private m_oAuditDBValues() As Object

    ''' <summary>
    ''' Sets values for audit fields
    ''' </summary>
    ''' <value>Must be an array of any value with at least length 3
    ''' The two first values must be values to update audit fields (normally this fields have datetime values). The third value must be a UserId from UsersOrganizationsManager
    ''' </value>
    ''' <remarks></remarks>
    <System.ComponentModel.Description("Sets values for audit fields"), _
    System.ComponentModel.Category("TablesManager Configuration")> _
    Public Property AuditDBValues() As Object()
        Get
            ' The value is stored on oTablesManagerData, not in a field of this class.
            Return oTablesManagerData.AuditDBValues
        End Get
        Set(ByVal Value As Object())
            oTablesManagerData.AuditDBValues = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to on. InitForm uses it to choose between the paged grid control and the plain
    ''' grid.
    ''' </summary>
    Friend m_bHasPagination As Boolean = True
    <System.ComponentModel.Category("TablesManager Configuration"), _
    System.ComponentModel.DefaultValue(True)> _
    Public Property HasPagination() As Boolean
        Get
            Return m_bHasPagination
        End Get
        Set(ByVal Value As Boolean)
            m_bHasPagination = Value
        End Set
    End Property

    Friend m_bHasLogicDelete As Boolean = False
    <System.ComponentModel.Category("TablesManager Configuration"), _
    System.ComponentModel.DefaultValue(False)> _
    Public Property HasLogicDelete() As Boolean
        Get
            Return m_bHasLogicDelete
        End Get
        Set(ByVal Value As Boolean)
            m_bHasLogicDelete = Value
            ' Turning logic delete on also turns pagination off, because the split views are built
            ' from the one loaded table. Turning it off leaves HasPagination as it was.
            If Value Then HasPagination = False
        End Set
    End Property

    ''' <summary>
    ''' A DataTable.Select expression. UpdateDataViews puts the rows it matches in the deleted view.
    ''' An empty or unset filter sends every row to the current view.
    ''' </summary>
    Friend m_sLogicDeleteFilter As String
    <System.ComponentModel.Category("TablesManager Configuration")> _
    Public Property LogicDeleteFilter() As String
        Get
            Return m_sLogicDeleteFilter
        End Get
        Set(ByVal Value As String)
            m_sLogicDeleteFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' The type for the caller-supplied delete and restore callbacks. Each takes the affected
    ''' DataRow and returns an Object. This class only stores them.
    ''' </summary>
    Public Delegate Function DeleteRestoreRow(ByVal dRow As DataRow) As Object
    Friend m_Delete As DeleteRestoreRow
    <System.ComponentModel.Category("TablesManager Configuration")> _
    Public Property DeleteRowDelegate() As DeleteRestoreRow
        Get
            Return m_Delete
        End Get
        Set(ByVal Value As DeleteRestoreRow)
            m_Delete = Value
        End Set
    End Property

    Friend m_Restore As DeleteRestoreRow
    <System.ComponentModel.Category("TablesManager Configuration")> _
    Public Property RestoreRowDelegate() As DeleteRestoreRow
        Get
            Return m_Restore
        End Get
        Set(ByVal Value As DeleteRestoreRow)
            m_Restore = Value
        End Set
    End Property

    ''' <summary>
    ''' Reset and CommonInit both clear it back to False.
    ''' </summary>
    Private m_bCheckEndDate As Boolean
    ''' <summary>
    ''' Indica si se desea verificar que la fecha FechaFin sea posterior a la
    ''' fecha de inicio actual.
    ''' </summary>
    ''' <value>m_bCheckEndDate</value>
    ''' <remarks>
    ''' </remarks>
    <System.ComponentModel.Category("TablesManager Configuration")> _
    Public Property CheckEndDate() As Boolean
        Get
            Return m_bCheckEndDate
        End Get
        Set(ByVal Value As Boolean)
            m_bCheckEndDate = Value
        End Set
    End Property

    Private m_sResourceKeyForDateCheckError As String
    Public Property ResourceKeyForDateCheckError() As String
        Get
            Return m_sResourceKeyForDateCheckError
        End Get
        Set(ByVal Value As String)
            m_sResourceKeyForDateCheckError = Value
        End Set
    End Property

#End Region

#Region "Funciones publicas"
    ''' <summary>
    ''' Clean configuration
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset()
        Try

            ' The shared data is reset first so that the collections taken from it below are the
            ' reset ones.
            oTablesManagerData.Reset()

            m_bHasChanged = False

            ' Enabled = True comes first so that CanTablesManager = True passes the m_bEnabled
            ' guard and restores all three permissions, even after the component was disabled.
            Enabled = True
            CanTablesManager = True

            Tables = oTablesManagerData.Tables
            TablesOnlyForFilter = oTablesManagerData.TablesOnlyForFilter

            Columns = oTablesManagerData.Columns
            ColumnsOnlyForFilter = oTablesManagerData.ColumnsOnlyForFilter

            m_CopyValuesColumns = New ArrayList
            m_IdentityColumns = New ArrayList

            ' Assigns the field directly, so the MasterTables setter's rebinding does not run
            ' during a reset.
            m_dSetMasterTables = Nothing
            m_dTableCurrentRows = Nothing
            m_dTableDeletedRows = Nothing

            m_bCheckEndDate = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Add column to filter but don't show
    ''' </summary>
    ''' <param name="oTablesManagerColumn">Column</param>
    ''' <remarks></remarks>
    Public Sub AddColumnOnlyForFilter(ByVal oTablesManagerColumn As TablesManagerColumn)
        Try
            ' Storage and validation are done by oTablesManagerData. On an unexpected failure the
            ' column name is logged with the error.
            Me.oTablesManagerData.AddColumnOnlyForFilter(oTablesManagerColumn)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, oTablesManagerColumn.ColumnName)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Add column
    ''' </summary>
    ''' <param name="oTablesManagerColumn">Column</param>
    ''' <remarks></remarks>
    Public Sub AddColumn(ByVal oTablesManagerColumn As TablesManagerColumn)
        Try
            Me.oTablesManagerData.AddColumn(oTablesManagerColumn)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, oTablesManagerColumn.ColumnName)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Add tables to only filter with them but no to show it
    ''' </summary>
    ''' <param name="sTableName">Name of table to add</param>
    ''' <param name="sTableAlias">Alias of table in database</param>
    ''' <remarks></remarks>
    Public Sub AddTableOnlyForFilter(ByVal sTableName As String, ByVal sTableAlias As String)
        Try
            ' On an unexpected failure the table name and alias are logged with the error.
            Me.oTablesManagerData.AddTableOnlyForFilter(sTableName, sTableAlias)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, sTableName, sTableAlias)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Ensert column on Table(TablesManagerOrder)
    ''' </summary>
    ''' <param name="sTableName">Name of Table to add</param>
    ''' <param name="sTableAlias">Alias of table in database</param>
    ''' <param name="iTablesManagerOrder">Position on table(if == 0 it will be first item if == totalcolumns+1 or more is last item)</param>
    ''' <remarks></remarks>
    Public Sub AddTable(ByVal sTableName As String, ByVal sTableAlias As String, ByVal iTablesManagerOrder As Integer)
        Try
            ' On an unexpected failure the name, alias and order are logged with the error.
            Me.oTablesManagerData.AddTable(sTableName, sTableAlias, iTablesManagerOrder)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, sTableName, sTableAlias, iTablesManagerOrder)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Ensert column on Table(TablesManagerOrder)
    ''' </summary>
    ''' <param name="sTableName">Name of Table to add</param>
    ''' <param name="iTablesManagerOrder">Position on table(if == 0 it will be first item if == totalcolumns+1 or more is last item)</param>
    ''' <remarks></remarks>
    Public Sub AddTable(ByVal sTableName As String, ByVal iTablesManagerOrder As Integer)
        Try
            ' Uses the table name as its own alias. For example, AddTable("Orders", 2) behaves
            ' like AddTable("Orders", "Orders", 2).
            AddTable(sTableName, sTableName, iTablesManagerOrder)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, sTableName, iTablesManagerOrder)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Initialize Form to show 
    ''' </summary>
    ''' <param name="sDBProviderKey">Provider key to access db</param>
    ''' <remarks></remarks>
    Private Sub InitForm(ByVal sDBProviderKey As String)
        ' Set only by columns whose visibility is Hidden. VeryHidden columns do not make the
        ' expand and collapse buttons appear.
        Dim bHasHidden As Boolean = False


        Try
            m_sDBProviderKey = sDBProviderKey
            m_PrimaryKeys = New ArrayList()

            'Create array for knowing witch columns are visible
            ReDim m_bHiddens(Columns.Count - 1)
            ReDim m_bVisibleAll(Columns.Count - 1)

            'Loop pk and hidden columns on form
            For i As Integer = 0 To (Columns.Count - 1) Step 1
                Dim oColumn As TablesManagerColumn = DirectCast(Columns(i), TablesManagerColumn)
                If Not bHasHidden AndAlso oColumn.Visibility = TablesManagerColumn.iVisibility.Hidden Then
                    bHasHidden = True
                End If

                ' Worked example: visibilities Visible, Hidden, VeryHidden give m_bHiddens False,
                ' True, True and m_bVisibleAll False, False, True, and bHasHidden becomes True.
                m_bHiddens(i) = (oColumn.Visibility <> TablesManagerColumn.iVisibility.Visible)
                m_bVisibleAll(i) = (oColumn.Visibility = TablesManagerColumn.iVisibility.VeryHidden)

                'Crear columnas que son PK
                If oColumn.IsPK Then
                    ' Primary keys are kept by ColumnAlias, in Columns order.
                    ' CreatePrimaryKeyColumns later looks up the loaded table's columns by these
                    ' names.
                    m_PrimaryKeys.Add(oColumn.ColumnAlias)
                End If

                If oColumn.IsIdentity Then
                    m_IdentityColumns.Add(i)
                End If

                If oColumn.SetDefaultValue Then
                    m_CopyValuesColumns.Add(i)
                End If
            Next

            ' The form is given this component and is created only after the per-column arrays are
            ' filled.
            m_frmTablesManager = New FormTablesManager(Me)

            'Initialize title
            m_frmTablesManager.ResourceKeyForText = m_sResourceKeyForTitle

            'Add to labels because datagrid is wrong
            If m_bHasLogicDelete Then
                ' With logic delete on, the view switch and the Delete and Restore buttons are
                ' shown.
                m_frmTablesManager.radioShowDeleted.Visible = True
                m_frmTablesManager.radioShowCurrent.Visible = True

                m_frmTablesManager.btRestore.Visible = True
                m_frmTablesManager.btDelete.Visible = True

                ' Assigns the field directly to bypass the CanDelete setter, which would touch
                ' oGrid before it is chosen below. ConfigurateDataGrid then turns off the grid's
                ' own row removal.
                m_bCanDelete = False
            Else
                m_frmTablesManager.radioShowDeleted.Visible = False
                m_frmTablesManager.radioShowCurrent.Visible = False

                m_frmTablesManager.btRestore.Visible = False
                m_frmTablesManager.btDelete.Visible = False
            End If

            ' oGrid points either at the grid inside the paged control or at the plain grid, and
            ' the other control is hidden. Every later grid call goes through oGrid, so this
            ' choice fixes which grid they affect.
            If HasPagination Then
                oGrid = m_frmTablesManager.oWinDataGrid.Grid
                m_frmTablesManager.oGrid.Visible = False
                m_frmTablesManager.oWinDataGrid.Visible = True
            Else
                oGrid = m_frmTablesManager.oGrid
                m_frmTablesManager.oGrid.Visible = True
                m_frmTablesManager.oWinDataGrid.Visible = False
            End If

            m_frmTablesManager.Height = m_iHeight
            m_frmTablesManager.Width = m_iWidth

            ' Runs after the form exists, so ChangeLanguage reaches the form instead of doing
            ' nothing.
            ChangeLanguage(Resources.ResourcesPool.Manager)


            'Ocultar botones y pintar en ciclo
            m_frmTablesManager.btExpand.Visible = bHasHidden
            m_frmTablesManager.btCollapse.Visible = bHasHidden
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Create Form and returns it
    ''' </summary>
    ''' <param name="sDBProviderKey">Provider key to access db</param>
    ''' <returns>Form</returns>
    ''' <remarks></remarks>
    Public Function GetForm(ByVal sDBProviderKey As String) As WinForm
        Try
            ' Builds the form without showing it, and a new form is built on every call.
            InitForm(sDBProviderKey)
            Return m_frmTablesManager

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Creates the form and shows it as a modal dialog. Returns True once it has closed, so the
    ''' callers reload what the editor may have changed.
    ''' </summary>
    ''' <param name="sDBProviderKey">Provider key to access db</param>
    Public Function ShowDialog(ByVal sDBProviderKey As String) As Boolean
        Try
            ' Blocks until the dialog closes, because the form is shown modally.
            InitForm(sDBProviderKey)
            m_frmTablesManager.ShowDialog()
            Return True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

#Region "Funciones Friend"

    ''' <summary>
    ''' Remember the page size and page number of the most recent ConfigurateDataGrid call.
    ''' </summary>
    Private m_iRowsPerPage As Integer
    Private m_iPageNum As Integer

    ''' <summary>
    ''' Requires InitForm to have run, since it uses m_frmTablesManager, oGrid and m_PrimaryKeys.
    ''' Each call reloads one page from the server and rebinds the grid.
    ''' </summary>
    Friend Sub ConfigurateDataGrid(ByVal iRowsPerPage As Integer, ByVal iPageNum As Integer)
        Dim lserver As Server.TablesManagerServer
        Try
            m_iRowsPerPage = iRowsPerPage
            m_iPageNum = iPageNum

            lserver = New Server.TablesManagerServer()
            'Limpiamos los errores de todos los controles del formulario
            'Borrar errores
            m_frmTablesManager.ClearErrors()

            ' Asks the server for only the rows of the requested page, together with the
            ' filter-only tables and columns. The result table is named m_sDataSetTableName.
            Dim dTable As DataTable = lserver.GetTable(DBProviderKey, m_sDataSetTableName, Tables, TablesOnlyForFilter, Columns, ColumnsOnlyForFilter, iRowsPerPage, iPageNum)

            ' Grid repainting is suspended until EndUpdate, so the binding and formatting below
            ' are applied together.
            oGrid.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

            ' Keys the table by the configured primary-key columns. DataTable throws if the loaded
            ' rows contain duplicate key values, and that failure is logged and rethrown. With no
            ' key columns configured, an empty array leaves the table without a key.
            dTable.PrimaryKey = CreatePrimaryKeyColumns(dTable)

            oTablesManagerData.dTable = dTable

            If HasLogicDelete Then
                ' Splits the loaded table into the current and deleted views.
                UpdateDataViews()

                ' Marks every copied row as Unchanged, so that ActualizaDatosTabla later treats
                ' only user edits as changes.
                m_dTableDeletedRows.AcceptChanges()
                m_dTableCurrentRows.AcceptChanges()

                ' The radio button decides which of the two views the grid shows after a reload.
                If Not m_frmTablesManager.radioShowDeleted Is Nothing _
                 AndAlso m_frmTablesManager.radioShowDeleted.Checked Then
                    oGrid.DataSource = m_dTableDeletedRows
                Else
                    oGrid.DataSource = m_dTableCurrentRows
                End If
            Else
                oGrid.DataSource = oTablesManagerData.dTable
            End If

            ' The stored permissions are pushed to the new binding, including the delete
            ' permission that InitForm cleared for logic delete.
            oGrid.EnableAddNew = m_bCanInsert

            oGrid.EnableEdit = m_bCanModify
            oGrid.EnableRemove = m_bCanDelete

            If HasPagination Then
                'Set current page and number of rows
                m_frmTablesManager.oWinDataGrid.CurrentPage = iPageNum

                'Set number rows of table
                m_frmTablesManager.oWinDataGrid.RegisterCount = lserver.GetNumberRowsOfTable(DBProviderKey _
                   , Tables, TablesOnlyForFilter, Columns, ColumnsOnlyForFilter)
            End If

            ' Formatting runs after binding because it looks up the grid's bound columns by alias.
            FormatColumns()

            oGrid.EndUpdate(True)

            'Paginas con paginador cansan IDisposed y provocan errores
            If Not oGrid Is Nothing AndAlso Not Me.oGrid.IsDisposed Then
                oGrid.ChangeLanguage(Resources.ResourcesPool.Manager)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, iRowsPerPage, iPageNum)
            Throw New LogSavedException
        Finally
            ' Only drops the local reference to the server object, on success or failure alike.
            lserver = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Applies each TablesManagerColumn's settings to the matching bound grid column, which is
    ''' found by ColumnAlias. Columns with no bound grid column are skipped.
    ''' </summary>
    Friend Sub FormatColumns()
        Try

            If Not oGrid Is Nothing Then
                oGrid.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.None)

                For i As Integer = 0 To Columns.Count() - 1 Step 1
                    If Columns.Item(i) Is Nothing Then
                        Continue For
                    End If

                    Dim oCol As TablesManagerColumn = DirectCast(Columns.Item(i), TablesManagerColumn)

                    If oGrid.Binder.InternalColumns.Contains(oCol.ColumnAlias) Then

                        Dim oGridColumn As Syncfusion.Windows.Forms.Grid.GridBoundColumn = oGrid.Binder.InternalColumns(oCol.ColumnAlias)
                        ' SetColWidth and SetColHidden take grid column numbers one above this
                        ' bound-column index, while SetColumnCellType takes the index itself.
                        Dim iGridColIndex As Integer = oGrid.Binder.InternalColumns.IndexOf(oGridColumn)

                        If Not (oGridColumn Is Nothing) Then
                            oGridColumn.ReadOnly = oCol.ReadOnly

                            ' A width of -1 leaves the grid's own width. For example, with Width
                            ' 120 at bound index 2, grid column 3 becomes 120 wide.
                            If oCol.Width <> -1 Then
                                oGrid.SetColWidth(iGridColIndex + 1, iGridColIndex + 1, oCol.Width)
                            End If

                            ' A foreign-key column becomes a combo box. It stores
                            ' ForeignColumnName values and shows ForeignDisplayMember, taken from
                            ' the master table named ForeignTableName, so MasterTables must
                            ' contain that table.
                            If oCol.ForeignKey Then
                                'Set combobox in grid column
                                oGrid.SetColumnCellType(iGridColIndex, WinDataGrid.CellTypes.ComboBox)

                                'Indicar para columnas con fk, cual es datasource para presentarlo.
                                oGridColumn.StyleInfo.DataSource = MasterTables.Tables(oCol.ForeignTableName)
                                oGridColumn.StyleInfo.DisplayMember = oCol.ForeignDisplayMember
                                oGridColumn.StyleInfo.ValueMember = oCol.ForeignColumnName
                                oGridColumn.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
                            End If

                            ' If Using Reloader Combobox set Combo as Grid Type and dont set DataSource only
                            If oCol.ComboReload Then
                                oGrid.SetColumnCellType(iGridColIndex, WinDataGrid.CellTypes.ComboBox)
                            End If

                            ' -1 means no explicit type. An explicit type is applied last, so it
                            ' replaces a combo box type set above for foreign keys.
                            If oCol.ColumnType <> -1 Then
                                If oCol.ColumnType = WinDataGrid.CellTypes.Checkbox Then
                                    ' Checkbox cells store the strings "1" and "0" for checked and
                                    ' unchecked.
                                    oGridColumn.StyleInfo.CheckBoxOptions.CheckedValue = CStr(1)
                                    oGridColumn.StyleInfo.CheckBoxOptions.UncheckedValue = CStr(0)
                                End If

                                oGrid.SetColumnCellType(iGridColIndex, oCol.ColumnType)
                            End If
                        End If
                    End If
                Next

                'Ocultar las columnas necesarias
                For i As Integer = 1 To oGrid.Binder.InternalColumns.Count Step 1
                    If m_bHiddens.Length >= i Then
                        oGrid.SetColHidden(i, i, m_bHiddens(i - 1))
                    End If
                Next
                If Not Me.oGrid.IsDisposed Then
                    oGrid.ChangeLanguage(Resources.ResourcesPool.Manager)
                End If

                oGrid.EndUpdate(True)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Change language of all the controls in form
    ''' </summary>
    ''' <param name="oMultiLanguage">language to set</param>
    ''' <remarks></remarks>
    Public Sub ChangeLanguage(ByVal oMultiLanguage As Resources.ResourcesPool) Implements Generic.Resources.IMultiLanguage.ChangeLanguage
        Try
            Dim oStopwatch As New Stopwatch
            oStopwatch.Start()
            If Not Me.m_frmTablesManager Is Nothing Then
                ' Before InitForm creates the form, only the timing runs.
                m_frmTablesManager.ChangeLanguage(oMultiLanguage)
            End If
            ' This Stopwatch class takes a label when it stops, unlike the System.Diagnostics one.
            oStopwatch.Stop("ChangeLanguage")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sets the combo data source of the grid bound column at iIndexColumn, the same index used in
    ''' Columns. Nothing happens when master tables, Columns or the form are missing, or when the
    ''' index is past the bound-column count.
    ''' </summary>
    Public Function ReBindOneTable(ByVal dTable As DataTable, ByVal iIndexColumn As Integer)

        Try
            If Not m_dSetMasterTables Is Nothing AndAlso Not Columns Is Nothing Then
                Dim oColumn As TablesManagerColumn = DirectCast(Columns(iIndexColumn), TablesManagerColumn)
                'pasar Buscamos el formulario
                If Not m_frmTablesManager Is Nothing Then
                    'Ajustamos el formulario

                    If oGrid.Binder.InternalColumns.Count > iIndexColumn Then

                        oGrid.Binder.InternalColumns.Item(iIndexColumn).StyleInfo.DataSource = dTable

                    End If

                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private m_oStyle As WinStyle
    Public Function ApplyStyle(ByVal oStyle As WinStyle)
        Try
            ' Only stores the style. The grid and the form are not changed here.
            m_oStyle = oStyle
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Set to False while UpdateDataViews fills the views, so that the RowChanged handler does
    ''' nothing for rows being copied in.
    ''' </summary>
    Private m_bDoRowChange As Boolean
    ''' <summary>
    ''' Rebuilds the current and deleted views from oTablesManagerData.dTable. Each view row records
    ''' its source row index in an extra last column, Original_Row.
    ''' </summary>
    Friend Sub UpdateDataViews()

        Try
            Dim oStopwatch As New Stopwatch
            oStopwatch.Start()
            'unregister sort events
            m_bDoRowChange = False

            If Me.m_bHasLogicDelete Then
                ' Clone copies only the schema, not the rows. Original_Row is added after the
                ' source columns, so it is always the last column.
                m_dTableDeletedRows = oTablesManagerData.dTable.Clone()
                m_dTableDeletedRows.Columns.Add("Original_Row", GetType(Integer))
                m_dTableCurrentRows = oTablesManagerData.dTable.Clone()
                m_dTableCurrentRows.Columns.Add("Original_Row", GetType(Integer))

                Dim dRows() As DataRow
                ' An unset filter compares equal to "" in Visual Basic, so dRows stays Nothing and
                ' every row goes to the current view.
                If m_sLogicDeleteFilter <> "" Then
                    dRows = oTablesManagerData.dTable.Select(m_sLogicDeleteFilter)
                End If

                Dim oNewRowDeleted As DataRow
                Dim oNewRowCurrent As DataRow
                Dim oCurrentRow As DataRow
                For i As Integer = 0 To oTablesManagerData.dTable.Rows.Count - 1

                    oCurrentRow = oTablesManagerData.dTable.Rows(i)
                    ' Array.IndexOf matches the very row objects that Select returned. Worked
                    ' example: with 4 source rows where the filter matches rows 1 and 3, the
                    ' deleted view gets Original_Row 1 and 3, and the current view gets 0 and 2.
                    If dRows IsNot Nothing AndAlso Array.IndexOf(dRows, oTablesManagerData.dTable.Rows(i)) > -1 Then
                        oNewRowDeleted = m_dTableDeletedRows.NewRow()

                        ' Copies every column except the last one, Original_Row, which is set just
                        ' below.
                        For j As Integer = 0 To oNewRowDeleted.Table.Columns.Count - 2
                            oNewRowDeleted(j) = oCurrentRow(j)
                        Next

                        oNewRowDeleted(oNewRowDeleted.Table.Columns.Count - 1) = i

                        m_dTableDeletedRows.Rows.Add(oNewRowDeleted)
                    Else
                        oNewRowCurrent = m_dTableCurrentRows.NewRow()

                        For j As Integer = 0 To oNewRowCurrent.Table.Columns.Count - 2
                            oNewRowCurrent(j) = oCurrentRow(j)
                        Next

                        oNewRowCurrent(oNewRowCurrent.Table.Columns.Count - 1) = i

                        m_dTableCurrentRows.Rows.Add(oNewRowCurrent)
                    End If

                Next
            Else
            End If

            ' Both views start with all rows Unchanged, so that a row's state later reflects user
            ' edits only.
            m_dTableCurrentRows.AcceptChanges()
            m_dTableDeletedRows.AcceptChanges()

            m_bDoRowChange = True
            oStopwatch.Stop("UpdateDataViews")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Maps a view row back to its source row through Original_Row, which is -1 for rows added in
    ''' the view. This relies on the source table's row order being unchanged since UpdateDataViews.
    ''' </summary>
    Private Function GetRowInSourceTable(ByVal dRowToFind As DataRow) As DataRow

        Try
            Dim iIndex As Integer = CInt(dRowToFind("Original_Row"))
            If iIndex = -1 Then
                Return Nothing
            End If

            Return oTablesManagerData.dTable.Rows(iIndex)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Copies changed view rows back into oTablesManagerData.dTable. Rows whose state is Unchanged
    ''' are skipped, rows added in the view are appended, and rows that came from the source are
    ''' overwritten in place.
    ''' </summary>
    Friend Sub ActualizaDatosTabla()
        Try
            Dim dRowOrig As DataRow
            Dim dRowNew As DataRow

            If Not m_dTableCurrentRows Is Nothing AndAlso Not m_dTableDeletedRows Is Nothing Then
                Dim i As Integer
                For i = 0 To m_dTableCurrentRows.Rows.Count - 1

                    If m_dTableCurrentRows.Rows(i).RowState <> DataRowState.Unchanged Then
                        dRowOrig = GetRowInSourceTable(m_dTableCurrentRows.Rows(i))

                        If dRowOrig Is Nothing Then
                            ' A row with Original_Row -1 has no source row, so a new source row is
                            ' filled and appended. Only the source's columns are copied, which
                            ' leaves out Original_Row.
                            dRowNew = oTablesManagerData.dTable.NewRow
                            Dim j As Integer
                            For j = 0 To oTablesManagerData.dTable.Columns.Count - 1
                                dRowNew(j) = m_dTableCurrentRows.Rows(i)(j)
                            Next
                            oTablesManagerData.dTable.Rows.Add(dRowNew)
                        Else
                            Dim l As Integer
                            ' Overwrites the source row field by field, stopping at the source's
                            ' column count so the extra Original_Row column is never copied.
                            For l = 0 To oTablesManagerData.dTable.Columns.Count - 1
                                dRowOrig(l) = m_dTableCurrentRows.Rows(i)(l)
                            Next
                        End If
                    End If
                Next

                ' The deleted view is merged the same way, after the current view.
                For i = 0 To m_dTableDeletedRows.Rows.Count - 1

                    If m_dTableDeletedRows.Rows(i).RowState <> DataRowState.Unchanged Then
                        dRowOrig = GetRowInSourceTable(m_dTableDeletedRows.Rows(i))

                        If dRowOrig Is Nothing Then
                            dRowNew = oTablesManagerData.dTable.NewRow
                            Dim j As Integer
                            For j = 0 To oTablesManagerData.dTable.Columns.Count - 1
                                dRowNew(j) = m_dTableDeletedRows.Rows(i)(j)
                            Next
                            oTablesManagerData.dTable.Rows.Add(dRowNew)
                        Else
                            Dim l As Integer
                            For l = 0 To oTablesManagerData.dTable.Columns.Count - 1
                                dRowOrig(l) = m_dTableDeletedRows.Rows(i)(l)
                            Next
                        End If
                    End If
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Handles RowChanged for both views. A row added through the grid arrives with Original_Row
    ''' DBNull and is marked -1, so GetRowInSourceTable treats it as new.
    ''' </summary>
    Private Sub m_dTableCurrentRows_RowChanged(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles m_dTableCurrentRows.RowChanged, m_dTableDeletedRows.RowChanged

        Try
            Dim oStopwatch As New Stopwatch
            oStopwatch.Start()
            If m_bDoRowChange Then
                Dim dRowOrig As DataRow
                Dim m_dTable As DataTable = DirectCast(sender, DataTable)
                Dim oTableOrig As DataTable = oTablesManagerData.dTable

                If e.Row("Original_Row") Is DBNull.Value Then
                    ' Writing Original_Row raises RowChanged again, so the flag is switched off
                    ' around the write to keep the handler from acting on its own change.
                    m_bDoRowChange = False
                    e.Row("Original_Row") = -1
                    m_bDoRowChange = True
                End If
            End If
            oStopwatch.Stop("RowChanged: " & CStr(m_bDoRowChange) & " - ")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Funciones privadas"

    ''' <summary>
    ''' Save and Reject stay enabled while any of delete, insert or modify is allowed. Callers must
    ''' ensure that the form exists.
    ''' </summary>
    Private Sub EnableDisableButtons()

        Try

            If Not m_bCanDelete AndAlso Not m_bCanInsert AndAlso Not m_bCanModify Then
                m_frmTablesManager.btSave.Enabled = False
                m_frmTablesManager.btRejectChanges.Enabled = False
            Else
                m_frmTablesManager.btSave.Enabled = True
                m_frmTablesManager.btRejectChanges.Enabled = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Gives every column without a TableName the alias of the first entry in Tables, in the
    ''' SortedList's key order. This needs at least one table registered.
    ''' </summary>
    Private Sub SetColumnsTableName()
        Try
            If Not Columns Is Nothing Then
                For Each oColumn As TablesManagerColumn In Columns
                    If Not oColumn Is Nothing AndAlso (oColumn.TableName Is Nothing OrElse oColumn.TableName = "") Then
                        oColumn.TableName = DirectCast(Me.Tables.GetByIndex(0), TablesManagerTable).TableAlias
                    End If
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Turns the aliases in m_PrimaryKeys into the matching columns of the loaded table, in the
    ''' same order. For example, aliases Id and Code give a two-column key array.
    ''' </summary>
    Private Function CreatePrimaryKeyColumns(ByVal dTable As DataTable) As DataColumn()
        Try
            ' With no key aliases the upper bound is -1, which gives an empty array.
            Dim pkColumns(m_PrimaryKeys.Count - 1) As DataColumn
            Dim i As Integer = 0

            For i = 0 To m_PrimaryKeys.Count - 1
                pkColumns(i) = dTable.Columns.Item(m_PrimaryKeys.Item(i))
            Next

            Return pkColumns

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
#End Region

End Class
End Namespace
