' Holds the data for a filter-string query on a grid cell. Row and Column are fixed by the
' constructor and cannot change afterwards. Every other member is a plain read-write property with
' no validation. These properties hold 0 or Nothing until some code sets them: the parent column,
' field and table, the source to filter, the value and display members, and the resulting filter
' string.
Imports System.Windows.Forms

Public Class WinGridQueryFilterStringEventArgs
    Inherits System.EventArgs
    Private m_sFilter As String
    Private m_iRow As Integer
    Private m_iCol As Integer
    Private m_iParentCol As Integer
    Private m_sParentField As String
    Private m_sParentTable As String
    ''' <summary>
    ''' Typed as Object, so any data source can be stored here and readers must cast it themselves.
    ''' </summary>
    Private m_oTableToFilter As Object
    Private m_sValueMember As String
    Private m_sDisplayMember As String

    Public Sub New(ByVal iCurrentRow As Integer, ByVal iCurrentCol As Integer)
        MyBase.New()
        m_iRow = iCurrentRow
        m_iCol = iCurrentCol
    End Sub

    Public ReadOnly Property Row() As Integer
        Get
            Return m_iRow
        End Get
    End Property

    Public ReadOnly Property Column() As Integer
        Get
            Return m_iCol
        End Get
    End Property

    Public Property ParentColumn() As Integer
        Get
            Return m_iParentCol
        End Get
        Set(ByVal Value As Integer)
            m_iParentCol = Value
        End Set
    End Property

    Public Property ParentField() As String
        Get
            Return m_sParentField
        End Get
        Set(ByVal Value As String)
            m_sParentField = Value
        End Set
    End Property
    Public Property ParentTable() As String
        Get
            Return m_sParentTable
        End Get
        Set(ByVal Value As String)
            m_sParentTable = Value
        End Set
    End Property

    Public Property DataTableToFilter() As Object
        Get
            Return m_oTableToFilter
        End Get
        Set(ByVal Value As Object)
            m_oTableToFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' This property is empty (Nothing) unless a handler or the caller assigns it.
    ''' </summary>
    Public Property FilterString() As String
        Get
            Return m_sFilter
        End Get
        Set(ByVal Value As String)
            m_sFilter = Value
        End Set
    End Property

    Public Property DisplayMember() As String
        Get
            Return m_sDisplayMember
        End Get
        Set(ByVal Value As String)
            m_sDisplayMember = Value
        End Set
    End Property
    Public Property ValueMember() As String
        Get
            Return m_sValueMember
        End Get
        Set(ByVal Value As String)
            m_sValueMember = Value
        End Set
    End Property

End Class
