' Defines a combo-box cell type that stores a parent table, parent field, parent column index and
' list data source, and creates a WinGridRecursiveComboRenderer for each grid control. It also
' exposes QueryFilterString so listeners can supply filter details for the list. The stored
' settings are plain fields with no validation.
Imports Syncfusion.Windows.Forms.Grid

Public Class WinGridRecursiveComboModel
    Inherits GridComboBoxCellModel
    Private m_sParentTable As String
    Private m_sParentField As String
    Private m_iParentColIndex As Integer
    ''' <summary>
    ''' Typed as Object, so any data source can be stored and it is returned without conversion.
    ''' </summary>
    Private m_dSetListBox As Object

    ''' <summary>
    ''' Raised only through OnQueryFilterString, with args supplied by the caller.
    ''' </summary>
    Public Event QueryFilterString As WinGridQueryFilterStringEventHandler

    Public Property ParentTable() As String
        Get
            Return m_sParentTable
        End Get
        Set(ByVal Value As String)
            m_sParentTable = Value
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
    Public Property ParentColIndex() As Integer
        Get
            Return m_iParentColIndex
        End Get
        Set(ByVal Value As Integer)
            m_iParentColIndex = Value
        End Set
    End Property
    Public Property DataSource() As Object
        Get
            Return m_dSetListBox
        End Get
        Set(ByVal Value As Object)
            m_dSetListBox = Value
        End Set
    End Property

    Public Sub New(ByVal grid As GridModel)
        MyBase.New(grid)
    End Sub 'New

    Public Overrides Function CreateRenderer(ByVal control As Syncfusion.Windows.Forms.Grid.GridControlBase) As Syncfusion.Windows.Forms.Grid.GridCellRendererBase
        Try
            Return New WinGridRecursiveComboRenderer(control, Me)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' All handlers receive the same args object, so values they set on it, such as FilterString,
    ''' can be read by the caller after this returns.
    ''' </summary>
    Public Overridable Sub OnQueryFilterString(ByVal e As WinGridQueryFilterStringEventArgs)
        Try
            RaiseEvent QueryFilterString(Me, e)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

End Class
