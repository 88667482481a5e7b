Imports System.Runtime.Serialization

Namespace Generic.Log

    ''' <summary>
    ''' Thrown once an error has been written to the log, so that the callers up the stack pass it on
    ''' (or show its message) without logging it again.
    ''' </summary>
    <Serializable()> _
    Public Class LogSavedException
        Inherits ApplicationException

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal sMessage As String)
            MyBase.New(sMessage)
        End Sub

        Public Sub New(ByVal sMessage As String, ByVal oInnerException As Exception)
            MyBase.New(sMessage, oInnerException)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

End Namespace
