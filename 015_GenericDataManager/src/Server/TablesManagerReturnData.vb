' Collects copies of the tables and rows that failed a primary-key or foreign-key check, keeping
' each kind in its own DataSet so the result can be returned to a caller, including through
' serialization. Callers first register a table's schema with AddTable and then copy rows into it
' with AddRow; both pick the PK or FK DataSet through GetDataSetType. Any error other than
' LogSavedException is written to the server log with the error type and table name and replaced
' by a new LogSavedException, while an existing LogSavedException is rethrown unchanged so it is
' not logged twice.
Imports System.Runtime.Serialization
Imports Generic.Log
Imports Generic.Log.Server
Namespace Server
<Serializable()> _
Public Class TablesManagerReturnData
    Implements ISerializable
    Public Enum TablesManagerDBErrorType
        ErrorPK = 0 'Error PK.
        ErrorFK = 1 'Error FK.
    End Enum
    Private m_dSetErrorPKs As DataSet
    Private m_dSetErrorFKs As DataSet
    ''' <summary>
    ''' These keys are used by both GetObjectData and the serialization constructor and must stay
    ''' identical, or deserialization cannot find the values.
    ''' </summary>
    Private Const m_KEYPKEXISTSERIALIZATION As String = "PKE"
    Private Const m_KEYFKEXISTPKSERIALIZATION As String = "FKE"
    Public ReadOnly Property IsEmpty() As Boolean
        Get
            Dim ReturnValue As Boolean = False

            ' True only when neither DataSet holds any table; a registered table with zero rows
            ' still makes this False.
            If m_dSetErrorPKs.Tables.Count = 0 AndAlso _
            m_dSetErrorFKs.Tables.Count = 0 Then
                ReturnValue = True
            End If

            Return ReturnValue
        End Get
    End Property
    Public Property dSetErrorPKs() As DataSet
        Get
            Return (m_dSetErrorPKs)
        End Get
        Set(ByVal Value As DataSet)
            m_dSetErrorPKs = Value
        End Set
    End Property
    Public Property dSetErrorFKs() As DataSet
        Get
            Return (m_dSetErrorFKs)
        End Get
        Set(ByVal Value As DataSet)
            m_dSetErrorFKs = Value
        End Set
    End Property
    ''' <summary>
    ''' Restores both DataSets from the keys written by GetObjectData.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        m_dSetErrorPKs = info.GetValue(m_KEYPKEXISTSERIALIZATION, GetType(DataSet))
        m_dSetErrorFKs = info.GetValue(m_KEYFKEXISTPKSERIALIZATION, GetType(DataSet))
    End Sub
    ''' <summary>
    ''' Starts with two empty DataSets so IsEmpty is True and AddTable has a DataSet to add to.
    ''' </summary>
    Public Sub New()
        Me.dSetErrorFKs = New DataSet
        Me.dSetErrorPKs = New DataSet
    End Sub
    Public Sub AddTable(ByVal oTablesManagerDBErrorType As TablesManagerDBErrorType, _
                        ByVal dTable As DataTable)
        Try
            Dim dSetReturn As DataSet = GetDataSetType(oTablesManagerDBErrorType)
            ' A table name already registered in the chosen DataSet is skipped, so calling
            ' AddTable twice for one table adds it only once; Clone copies the schema but no rows.
            If dSetReturn.Tables.IndexOf(dTable.TableName) = -1 Then
                dSetReturn.Tables.Add(dTable.Clone)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, _
                                         CInt(oTablesManagerDBErrorType), _
                                         dTable.TableName)
            Throw New LogSavedException
        End Try
    End Sub
    Public Sub AddRow(ByVal oTablesManagerDBErrorType As TablesManagerDBErrorType, _
                      ByVal sTableName As String, _
                      ByVal dRow As DataRow)
        Dim dRowTemp As DataRow
        Dim dSetReturn As DataSet

        Try
            dSetReturn = GetDataSetType(oTablesManagerDBErrorType)
            ' The table must already have been added with AddTable for this same error type;
            ' otherwise the lookup finds no table, the call fails, and the failure is logged and
            ' surfaced as LogSavedException.
            dRowTemp = dSetReturn.Tables(sTableName).NewRow
            ' Values are copied by position for every column of the stored table, so the source
            ' row needs at least as many columns, in the same order.
            For i As Integer = 0 To (dSetReturn.Tables(sTableName).Columns.Count - 1)
                dRowTemp.Item(i) = dRow.Item(i)
            Next i
            dSetReturn.Tables(sTableName).Rows.Add(dRowTemp)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, _
                                         CInt(oTablesManagerDBErrorType), _
                                         sTableName)
            Throw New LogSavedException
        End Try
    End Sub
    Public Sub AddRow(ByVal oTablesManagerDBErrorType As TablesManagerDBErrorType, _
                      ByVal sTableName As String, _
                      ByVal dRowCollection As DataRowCollection)
        Try
            ' Rows are added one at a time through the single-row overload; if one fails, the rows
            ' copied before it stay in the table.
            For i As Integer = 0 To (dRowCollection.Count - 1)
                AddRow(oTablesManagerDBErrorType, _
                       sTableName, _
                       dRowCollection.Item(i))
            Next i
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, _
                                         CInt(oTablesManagerDBErrorType), _
                                         sTableName)
            Throw New LogSavedException
        End Try
    End Sub
    Public Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        info.AddValue(m_KEYPKEXISTSERIALIZATION, Me.dSetErrorPKs)
        info.AddValue(m_KEYFKEXISTPKSERIALIZATION, Me.dSetErrorFKs)
    End Sub
    Private Function GetDataSetType(ByVal oTablesManagerDBErrorType As TablesManagerDBErrorType) As DataSet
        Dim ReturnValue As DataSet

        Try
            Select Case oTablesManagerDBErrorType
                Case TablesManagerDBErrorType.ErrorFK
                    ReturnValue = m_dSetErrorFKs
                Case TablesManagerDBErrorType.ErrorPK
                    ReturnValue = m_dSetErrorPKs
            End Select

            Return (ReturnValue)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, CInt(oTablesManagerDBErrorType))
            Throw New LogSavedException
        End Try
    End Function
End Class
End Namespace
