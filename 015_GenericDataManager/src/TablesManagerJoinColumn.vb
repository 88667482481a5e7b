' Describes one column used in a join by its table name and column name, plus a flag saying
' whether the column is returned, and serializes those three values under fixed keys.
' TableColumnName builds the qualified name from the two names.
Imports System.ComponentModel
Imports System.Runtime.Serialization

<Serializable()>
Public Class TablesManagerJoinColumn
    Implements System.Runtime.Serialization.ISerializable
    ''' <summary>
    ''' Shared by GetObjectData and the serialization constructor; the keys must match for a round
    ''' trip to work.
    ''' </summary>
    Const m_SERIALIZATION_TABLE_NAME As String = "TableName"
    Const m_SERIALIZATION_COLUMN_NAME As String = "ColumnName"
    Const m_SERIALIZATION_IS_RETURNED As String = "IsReturned"
    ''' <summary>
    ''' Defaults to True, matching the DefaultValue attribute on IsReturned.
    ''' </summary>
    Private m_bIsReturned As Boolean = True
    <Category("Configuration")>
    Private m_sColumnName As String
    <Category("Configuration")>
    Private m_TableName As String
    ''' <summary>
    ''' Only code in this assembly can create an instance directly; other code obtains one through
    ''' deserialization.
    ''' </summary>
    Friend Sub New()
    End Sub
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        Try
            m_TableName = info.GetString(m_SERIALIZATION_TABLE_NAME)
            m_sColumnName = info.GetString(m_SERIALIZATION_COLUMN_NAME)
            ' GetBoolean expects the key to be present, so data written without it cannot be read
            ' back.
            m_bIsReturned = info.GetBoolean(m_SERIALIZATION_IS_RETURNED)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Public Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        Try
            info.AddValue(m_SERIALIZATION_TABLE_NAME, m_TableName)
            info.AddValue(m_SERIALIZATION_COLUMN_NAME, m_sColumnName)
            info.AddValue(m_SERIALIZATION_IS_RETURNED, m_bIsReturned)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    <DefaultValue(True), Category("Configuration")>
    Public Property IsReturned() As Boolean
        Get
            Return (m_bIsReturned)
        End Get
        Set(ByVal value As Boolean)
            m_bIsReturned = value
        End Set
    End Property
    Public Property ColumnName() As String
        Get
            Return (m_sColumnName)
        End Get
        Set(ByVal Value As String)
            m_sColumnName = Value
        End Set
    End Property
    <Category("Configuration")>
    Public ReadOnly Property TableColumnName As String
        Get
            ' Prefixes the table name and a dot only when a table name is set: TableName "Orders"
            ' with ColumnName "Id" gives "Orders.Id", while a Nothing or empty TableName gives
            ' just "Id".
            Dim ReturnValue As String = ""

            If (Not m_TableName Is Nothing) _
            AndAlso (Not m_TableName = "") Then
                ReturnValue = m_TableName & "."
            End If

            Return (ReturnValue & m_sColumnName)
        End Get
    End Property
    Public Property TableName() As String
        Get
            Return (m_TableName)
        End Get
        Set(ByVal Value As String)
            m_TableName = Value
        End Set
    End Property
End Class
