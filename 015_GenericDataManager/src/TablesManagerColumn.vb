' Describes one column handled by TablesManagerData: its name, alias and table, filter and
' ordering flags, join columns, server-side value lookup settings, and display and editing options
' such as foreign key, visibility, width, cell type and default value. It implements ISerializable
' by hand, so only the fields written in GetObjectData and read back in the matching constructor
' cross a serialization boundary, under the string keys declared at the top. All other settings,
' including the validation delegate, come back with their declared initial values.
' TablesManagerData fills TableName when it is left empty.
Imports System.Collections
Imports System.Runtime.Serialization
Imports System.ComponentModel

''' Funciona como un Struct
<Serializable()> _
Public Class TablesManagerColumn
    Implements ISerializable

    ''' <summary>
    ''' These strings are the keys of the serialized form; GetObjectData and the deserialization
    ''' constructor must use the same key, so renaming one breaks reading data written earlier.
    ''' </summary>
    Private Const m_SERIALIZATION_TABLE_NAME As String = "TableName"
    Private Const m_SERIALIZATION_COLUMN_NAME As String = "ColumnName"
    Private Const m_SERIALIZATION_COLUMN_ALIAS As String = "ColumnAlias"
    Private Const m_SERIALIZATION_COLUMN_FILTER As String = "Filter"
    Private Const m_SERIALIZATION_IS_PK As String = "IsPK"
    Private Const m_SERIALIZATION_IS_NOT_MANAGE As String = "IsNotManage"
    Private Const m_SERIALIZATION_ORDER_BY As String = "Order By"
    Private Const m_SERIALIZATION_JOIN_COLUMNS As String = "JoinColumns"
    Private Const m_SERIALIZATION_GET_VALUE_IN_SERVER As String = "GetValueInServer"
    Private Const m_SERIALIZATION_GET_VALUE_IN_SERVER_TABLE_FROM As String = "GetValueInServerTableFrom"
    Private Const m_SERIALIZATION_GET_VALUE_IN_SERVER_TABLE_TO As String = "GetValueInServerTableTo"
    Private Const m_SERIALIZATION_GET_VALUE_IN_SERVER_COLUMN_FROM As String = "GetValueInServerColumnFrom"
    Private Const m_SERIALIZATION_GET_VALUE_IN_SERVER_COLUMN_TO As String = "GetValueInServerColumnTo"
    Private Const m_SERIALIZATION_GET_VALUE_IN_SERVER_COLUMN_VALUE As String = "GetValueInServerColumnValue"
    Private Const m_SERIALIZATION_GET_VALUE_IN_SERVER_SEQUENCE As String = "GetValueInServerSequence"
    Private Const m_SERIALIZATION_GET_VALUE_IN_SERVER_PK_COLUMNS As String = "GetValueInServerPKColumns"

    ''' <summary>
    ''' Marks an integer-backed setting such as Width or the cell type as not chosen.
    ''' </summary>
    Public Const NO_SET As Integer = -1

    Private m_bIsPK As Boolean = False
    Private m_bIsNotManage As Boolean = False
    Private m_bOrderBy As Boolean = False
    Private m_sFilter As String
    Private m_sColumnAlias As String
    Private m_sColumnName As String
    Private m_sTableName As String
    Private m_JoinColumns As ArrayList
    ''' <summary>
    ''' The GetValueInServer fields are all serialized, along with the identity fields above.
    ''' </summary>
    Private m_bGetValueInServer As Boolean = False
    Private m_sGetValueInServerTableFrom As String
    Private m_sGetValueInServerTableTo As String
    Private m_sGetValueInServerColumnFrom As String
    Private m_sGetValueInServerSecuence As String
    Private m_sGetValueInServerColumnTo As String
    Private m_sGetValueInServerColumnValue As String
    Private m_GetValueInServerBrotherPks As ArrayList

    ''' <summary>
    ''' None of the fields from here down are written by GetObjectData, so after deserialization
    ''' they hold their declared initial values.
    ''' </summary>
    Private m_bForeignKey As Boolean = False
    Private m_sForeignDisplayMember As String
    Private m_sForeignTableName As String
    Private m_sForeignColumnName As String
    Private m_bVisibility As iVisibility = iVisibility.Visible
    Private m_bReadOnly As Boolean = False
    Private m_iWidth As Integer = NO_SET
    ''' <summary>
    ''' Stores -1 in the enum, which falls outside whatever cell types are defined and so means that
    ''' no type has been chosen.
    ''' </summary>
    Private m_CellType As Gui.Forms.WinDataGrid.CellTypes = NO_SET
    Private m_bSetDefaultValue As Boolean = False
    Private m_bIsIdentity As Boolean = False
    Private m_sSequenceName As String
    Private m_sDefaultValue As String
    Private m_bComboReload As Boolean = False
    Private m_sComboReloadFilterColumnName As String
    ''' <summary>
    ''' Has no explicit initial value, so it starts at 0.
    ''' </summary>
    Private m_iComboReloadFilterColumnValueIndex As Integer

    ''' <summary>
    ''' Leaves every field at its declared initial value; string fields and both lists start as
    ''' Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Deserialization constructor called by the runtime; each GetString and GetBoolean throws
    ''' SerializationException if its key is missing from info.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        Try
            m_sTableName = info.GetString(m_SERIALIZATION_TABLE_NAME)
            m_sColumnName = info.GetString(m_SERIALIZATION_COLUMN_NAME)
            m_sColumnAlias = info.GetString(m_SERIALIZATION_COLUMN_ALIAS)
            m_sFilter = info.GetString(m_SERIALIZATION_COLUMN_FILTER)
            m_bOrderBy = info.GetBoolean(m_SERIALIZATION_ORDER_BY)
            m_bIsPK = info.GetBoolean(m_SERIALIZATION_IS_PK)
            m_bIsNotManage = info.GetBoolean(m_SERIALIZATION_IS_NOT_MANAGE)
            ' Comes back as Nothing if the list was never created before serialization.
            m_JoinColumns = CType(info.GetValue( _
                                        m_SERIALIZATION_JOIN_COLUMNS, _
                                        GetType(ArrayList)), ArrayList)
            m_bGetValueInServer = info.GetBoolean(m_SERIALIZATION_GET_VALUE_IN_SERVER)
            m_sGetValueInServerTableFrom = info.GetString(m_SERIALIZATION_GET_VALUE_IN_SERVER_TABLE_FROM)
            m_sGetValueInServerTableTo = info.GetString(m_SERIALIZATION_GET_VALUE_IN_SERVER_TABLE_TO)
            m_sGetValueInServerColumnFrom = info.GetString(m_SERIALIZATION_GET_VALUE_IN_SERVER_COLUMN_FROM)
            m_sGetValueInServerColumnTo = info.GetString(m_SERIALIZATION_GET_VALUE_IN_SERVER_COLUMN_TO)
            m_sGetValueInServerColumnValue = info.GetString(m_SERIALIZATION_GET_VALUE_IN_SERVER_COLUMN_VALUE)
            m_sGetValueInServerSecuence = info.GetString(m_SERIALIZATION_GET_VALUE_IN_SERVER_SEQUENCE)
            m_GetValueInServerBrotherPks = CType(info.GetValue( _
                                        m_SERIALIZATION_GET_VALUE_IN_SERVER_PK_COLUMNS, _
                                        GetType(ArrayList)), ArrayList)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes the same sixteen keys the deserialization constructor reads, including lists that may
    ''' be Nothing.
    ''' </summary>
    Public Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        Try
            info.AddValue(m_SERIALIZATION_TABLE_NAME, m_sTableName)
            info.AddValue(m_SERIALIZATION_COLUMN_NAME, m_sColumnName)
            info.AddValue(m_SERIALIZATION_COLUMN_ALIAS, m_sColumnAlias)
            info.AddValue(m_SERIALIZATION_COLUMN_FILTER, m_sFilter)
            info.AddValue(m_SERIALIZATION_ORDER_BY, m_bOrderBy)
            info.AddValue(m_SERIALIZATION_IS_PK, m_bIsPK)
            info.AddValue(m_SERIALIZATION_IS_NOT_MANAGE, m_bIsNotManage)
            info.AddValue(m_SERIALIZATION_JOIN_COLUMNS, m_JoinColumns)
            info.AddValue(m_SERIALIZATION_GET_VALUE_IN_SERVER, m_bGetValueInServer)
            info.AddValue(m_SERIALIZATION_GET_VALUE_IN_SERVER_TABLE_FROM, m_sGetValueInServerTableFrom)
            info.AddValue(m_SERIALIZATION_GET_VALUE_IN_SERVER_TABLE_TO, m_sGetValueInServerTableTo)
            info.AddValue(m_SERIALIZATION_GET_VALUE_IN_SERVER_COLUMN_FROM, m_sGetValueInServerColumnFrom)
            info.AddValue(m_SERIALIZATION_GET_VALUE_IN_SERVER_COLUMN_TO, m_sGetValueInServerColumnTo)
            info.AddValue(m_SERIALIZATION_GET_VALUE_IN_SERVER_COLUMN_VALUE, m_sGetValueInServerColumnValue)
            info.AddValue(m_SERIALIZATION_GET_VALUE_IN_SERVER_SEQUENCE, m_sGetValueInServerSecuence)
            info.AddValue(m_SERIALIZATION_GET_VALUE_IN_SERVER_PK_COLUMNS, m_GetValueInServerBrotherPks)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Creates the list on first use, so JoinColumns is Nothing until this is called once.
    ''' </summary>
    Public Sub AddJoinColumn(ByVal sTableName As String, ByVal sColumnName As String)
        Try
            Dim oTablesManagerJoinColumn As TablesManagerJoinColumn = New TablesManagerJoinColumn()
            oTablesManagerJoinColumn.ColumnName = sColumnName
            oTablesManagerJoinColumn.TableName = sTableName
            If m_JoinColumns Is Nothing Then m_JoinColumns = New ArrayList()
            m_JoinColumns.Add(oTablesManagerJoinColumn)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Creates the list on first use and keeps duplicates and insertion order.
    ''' </summary>
    Public Sub AddGetValueInServerColumnPKName(ByVal sColumnName As String)
        Try
            If m_GetValueInServerBrotherPks Is Nothing Then m_GetValueInServerBrotherPks = New ArrayList()
            m_GetValueInServerBrotherPks.Add(sColumnName)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    <Category("Configuration"), DefaultValue(False)> _
    Public Property IsPK() As Boolean
        Get
            Return m_bIsPK
        End Get
        Set(ByVal Value As Boolean)
            m_bIsPK = Value
        End Set
    End Property

    <Category("Configuration"), DefaultValue(False)> _
    Public Property IsNotManage() As Boolean
        Get
            Return m_bIsNotManage
        End Get
        Set(ByVal Value As Boolean)
            m_bIsNotManage = Value
        End Set
    End Property

    <Category("Configuration"), DefaultValue(False)> _
    Public Property OrderBy() As Boolean
        Get
            Return m_bOrderBy
        End Get
        Set(ByVal Value As Boolean)
            m_bOrderBy = Value
        End Set
    End Property

    <Category("Configuration")> _
    Public Property Filter() As String
        Get
            Return m_sFilter
        End Get
        Set(ByVal Value As String)
            m_sFilter = Value
        End Set
    End Property

    <Category("Configuration")> _
    Public Property ColumnAlias() As String
        Get
            Return m_sColumnAlias
        End Get
        Set(ByVal Value As String)
            m_sColumnAlias = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting the name also fills an empty alias, because Nothing and "" compare equal in VB.
    ''' Example: setting ColumnName to "ID" with no alias gives alias "ID", while a later ColumnName
    ''' of "CODE" leaves that alias as "ID".
    ''' </summary>
    <Category("Configuration")> _
    Public Property ColumnName() As String
        Get
            Return m_sColumnName
        End Get
        Set(ByVal Value As String)
            m_sColumnName = Value
            If m_sColumnAlias = "" Then
                m_sColumnAlias = m_sColumnName
            End If
        End Set
    End Property

    ''' <summary>
    ''' Example: table "T" and column "ID" give "T.ID", and an empty or Nothing table name gives
    ''' just "ID".
    ''' </summary>
    Public ReadOnly Property TableColumnName() As String
        Get
            Dim sTableName As String = ""
            If Not m_sTableName Is Nothing AndAlso m_sTableName <> "" Then
                sTableName = m_sTableName & "."
            End If
            Return sTableName & m_sColumnName
        End Get
    End Property

    ''' <summary>
    ''' Filled by TablesManagerData.SetColumnsTableName with the lowest-ordered table's alias when
    ''' it is left empty.
    ''' </summary>
    Public Property TableName() As String
        Get
            Return m_sTableName
        End Get
        Set(ByVal Value As String)
            m_sTableName = Value
        End Set
    End Property

    Public ReadOnly Property JoinColumns() As ArrayList
        Get
            Return m_JoinColumns
        End Get
    End Property

    <Category("Configuration"), DefaultValue(False)> _
    Public Property GetValueInServer() As Boolean
        Get
            Return m_bGetValueInServer
        End Get
        Set(ByVal Value As Boolean)
            m_bGetValueInServer = Value
        End Set
    End Property

    Public Property GetValueInServerTableFrom() As String
        Get
            Return m_sGetValueInServerTableFrom
        End Get
        Set(ByVal Value As String)
            m_sGetValueInServerTableFrom = Value
        End Set
    End Property

    Public Property GetValueInServerTableTo() As String
        Get
            Return m_sGetValueInServerTableTo
        End Get
        Set(ByVal Value As String)
            m_sGetValueInServerTableTo = Value
        End Set
    End Property

    Public Property GetValueInServerColumnFrom() As String
        Get
            Return m_sGetValueInServerColumnFrom
        End Get
        Set(ByVal Value As String)
            m_sGetValueInServerColumnFrom = Value
        End Set
    End Property

    Public Property GetValueInServerSecuence() As String
        Get
            Return m_sGetValueInServerSecuence
        End Get
        Set(ByVal Value As String)
            m_sGetValueInServerSecuence = Value
        End Set
    End Property

    Public Property GetValueInServerColumnTo() As String
        Get
            Return m_sGetValueInServerColumnTo
        End Get
        Set(ByVal Value As String)
            m_sGetValueInServerColumnTo = Value
        End Set
    End Property

    Public Property GetValueInServerColumnValue() As String
        Get
            Return m_sGetValueInServerColumnValue
        End Get
        Set(ByVal Value As String)
            m_sGetValueInServerColumnValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing until AddGetValueInServerColumnPKName has been called.
    ''' </summary>
    Public ReadOnly Property GetValueInServerBrotherPks() As ArrayList
        Get
            Return m_GetValueInServerBrotherPks
        End Get
    End Property

    <Category("Configuration"), DefaultValue(False)> _
    Public Property ForeignKey() As Boolean
        Get
            Return m_bForeignKey
        End Get
        Set(ByVal Value As Boolean)
            m_bForeignKey = Value
        End Set
    End Property

    <Category("Configuration")> _
    Public Property ForeignDisplayMember() As String
        Get
            Return m_sForeignDisplayMember
        End Get
        Set(ByVal Value As String)
            m_sForeignDisplayMember = Value
        End Set
    End Property

    <Category("Configuration")> _
    Public Property ForeignTableName() As String
        Get
            Return m_sForeignTableName
        End Get
        Set(ByVal Value As String)
            m_sForeignTableName = Value
        End Set
    End Property

    <Category("Configuration")> _
    Public Property ForeignColumnName() As String
        Get
            Return m_sForeignColumnName
        End Get
        Set(ByVal Value As String)
            m_sForeignColumnName = Value
        End Set
    End Property

    <Category("Configuration"), DefaultValue(iVisibility.Visible)> _
    Public Property Visibility() As iVisibility
        Get
            Return m_bVisibility
        End Get
        Set(ByVal Value As iVisibility)
            m_bVisibility = Value
        End Set
    End Property

    <Category("Configuration"), DefaultValue(False)> _
    Public Property [ReadOnly]() As Boolean
        Get
            Return m_bReadOnly
        End Get
        Set(ByVal Value As Boolean)
            m_bReadOnly = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds NO_SET (-1) until a width is assigned.
    ''' </summary>
    <Category("Configuration")> _
    Public Property Width() As Integer
        Get
            Return m_iWidth
        End Get
        Set(ByVal Value As Integer)
            m_iWidth = Value
        End Set
    End Property

    <Category("Configuration")> _
    Public Property ColumnType() As Gui.Forms.WinDataGrid.CellTypes
        Get
            Return m_CellType
        End Get
        Set(ByVal Value As Gui.Forms.WinDataGrid.CellTypes)
            m_CellType = Value
        End Set
    End Property

    ''' <summary>
    ''' Also turned on by the DefaultValue setter; that setter never turns it off.
    ''' </summary>
    <Category("Configuration")> _
    Public Property SetDefaultValue() As Boolean
        Get
            Return m_bSetDefaultValue
        End Get
        Set(ByVal Value As Boolean)
            m_bSetDefaultValue = Value
        End Set
    End Property

    <Category("Configuration")> _
    Public Property IsIdentity() As Boolean
        Get
            Return m_bIsIdentity
        End Get
        Set(ByVal Value As Boolean)
            m_bIsIdentity = Value
        End Set
    End Property

    <Category("Configuration")> _
    Public Property SequenceName() As String
        Get
            Return m_sSequenceName
        End Get
        Set(ByVal Value As String)
            m_sSequenceName = Value
        End Set
    End Property

    ''' <summary>
    ''' A non-empty value turns SetDefaultValue on, but setting "" or Nothing later does not turn it
    ''' back off. Example: "0" sets the flag, and a following "" keeps the flag True.
    ''' </summary>
    <Category("Configuration")> _
    Public Property DefaultValue() As String
        Get
            Return m_sDefaultValue
        End Get
        Set(ByVal Value As String)
            m_sDefaultValue = Value
            If m_sDefaultValue <> "" Then
                SetDefaultValue = True
            End If
        End Set
    End Property

    <Category("Configuration")> _
    Public Property ComboReload() As Boolean
        Get
            Return m_bComboReload
        End Get
        Set(ByVal Value As Boolean)
            m_bComboReload = Value
        End Set
    End Property

    <Category("Configuration")> _
    Public Property ComboReloadFilterColumnName() As String
        Get
            Return m_sComboReloadFilterColumnName
        End Get
        Set(ByVal Value As String)
            m_sComboReloadFilterColumnName = Value
        End Set
    End Property

    <Category("Configuration")> _
    Public Property ComboReloadFilterColumnValueIndex() As Integer
        Get
            Return m_iComboReloadFilterColumnValueIndex
        End Get
        Set(ByVal Value As Integer)
            m_iComboReloadFilterColumnValueIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Delegate a caller can attach to check a value; it is not serialized, so it is Nothing after
    ''' deserialization.
    ''' </summary>
    Public Delegate Function Validate(ByVal oValue As Object) As Boolean
    Private m_oValidate As Validate

    Public Property ValidateFunction() As Validate
        Get
            Return m_oValidate
        End Get
        Set(ByVal Value As Validate)
            m_oValidate = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as Visible for every column.
    ''' </summary>
    Public Enum iVisibility
        Visible
        Hidden
        VeryHidden
    End Enum
End Class
