' Extends the Windows Forms splitter with an AllowChangeColor flag kept in a private field and an
' overridable ChangeColor for IColorChanged. ChangeColor has an empty body here, so derived
' classes supply its behavior. Accessors use the same logging pattern: logged exceptions are
' rethrown, and any other error is logged remotely and replaced.
Imports Generic.Log

''' <summary>
''' Custom splittger.
''' </summary>
Public Class WinSplitter
    Inherits System.Windows.Forms.Splitter
    Implements IColorChanged
#Region "Propiedades"
    Private m_AllowChangeColor As Boolean

    Public Property AllowChangeColor() As Boolean
        Get
            Try
                Return Me.m_AllowChangeColor
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                Me.m_AllowChangeColor = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                ' The setter also passes the value it was assigning to the log.
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, CStr(Value))
                Throw New LogSavedException
            End Try
        End Set
    End Property

#End Region
#Region "Funciones"
    Public Overridable Sub ChangeColor() Implements IColorChanged.ChangeColor
        Try

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region


End Class
