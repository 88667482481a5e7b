' Represents one table entry with a name, an alias and an ordering position, and sorts entries by
' that position. It serializes itself through ISerializable under the keys "Name", "Alias" and
' "Order", and its special constructor reads the same keys back. The order is held internally as
' text and converted to and from an integer by its property.
Option Explicit On
Option Strict On
Option Compare Binary

Imports System.ComponentModel
Imports System.Runtime.Serialization

<SerializableAttribute()> _
Public Class TablesManagerTable
    Implements IComparable, ISerializable

#Region "Constructors"

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Deserialization constructor used by the formatter; the key names must match those written in
    ''' GetObjectData.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        Try
            m_sTableName = info.GetString("Name")
            m_sTableAlias = info.GetString("Alias")
            m_iTablesManagerOrder = info.GetString("Order")
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        Try
            info.AddValue("Name", m_sTableName)
            info.AddValue("Alias", m_sTableAlias)
            info.AddValue("Order", m_iTablesManagerOrder)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Private Members"

    Private m_sTableName As String
    Private m_sTableAlias As String
    ''' <summary>
    ''' Holds the order as a string, so it is serialized as text and parsed again on every read of
    ''' TablesManagerOrder.
    ''' </summary>
    Private m_iTablesManagerOrder As String

#End Region

#Region "Public Properties"

    <Category("Configuration")> _
    Public Property TableName() As String
        Get
            Return Me.m_sTableName
        End Get
        Set(ByVal Value As String)
            Me.m_sTableName = Value
        End Set
    End Property

    <Category("Configuration")> _
    Public Property TableAlias() As String
        Get
            Return m_sTableAlias
        End Get
        Set(ByVal Value As String)
            m_sTableAlias = Value
        End Set
    End Property

    <Category("Configuration")> _
    Public Property TablesManagerOrder() As Integer
        Get
            ' For example, a stored "3" returns 3, while text that is not an integer throws on
            ' read.
            Return CInt(m_iTablesManagerOrder)
        End Get
        Set(ByVal Value As Integer)
            m_iTablesManagerOrder = CStr(Value)
        End Set
    End Property

#End Region

#Region "Public Methods"

#Region "IComparable"

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

        Try
            If TypeOf obj Is TablesManagerTable Then
                ' Compares numerically, so order 2 sorts before order 10; any other argument,
                ' including Nothing, raises ArgumentException.
                Return TablesManagerOrder.CompareTo(DirectCast(obj, TablesManagerTable).TablesManagerOrder)
            Else
                Throw New ArgumentException
            End If


        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#End Region

End Class
