' Defines the streamed message that carries one file and its metadata, plus the event argument
' types that hand back the outcome of asynchronous UploadFile and DownloadFile calls. A caller
' fills RemoteFileInfo through either constructor and sends it. The completion arguments keep the
' raw results array and expose its first element typed as Result or RemoteFileInfo. Reading Result
' first rethrows any failure or cancellation recorded by the base class.
Option Strict On
Option Explicit On

Imports System
Imports System.ServiceModel

Namespace MtomServiceTortafen

    ''' <summary>
    ''' The file that travels in UploadFile and comes back from DownloadFile: the file's data as
    ''' the only body member (streamed, MTOM), its name, length and owner as message headers.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="RemoteFileInfo", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class RemoteFileInfo

        <System.ServiceModel.MessageHeaderAttribute(Namespace:="http://tempuri.org/")>  _
        Public FileName As String

        <System.ServiceModel.MessageHeaderAttribute(Namespace:="http://tempuri.org/")>  _
        Public IdentityUser As Integer

        ''' <summary>
        ''' Length travels as a header beside the stream, and nothing here checks it against the
        ''' number of bytes the stream actually yields.
        ''' </summary>
        <System.ServiceModel.MessageHeaderAttribute(Namespace:="http://tempuri.org/")>  _
        Public Length As Long

        <System.ServiceModel.MessageHeaderAttribute(Namespace:="http://tempuri.org/")>  _
        Public UserConected As String

        ''' <summary>
        ''' WCF streaming needs the stream to be the only body member, so any new field must be
        ''' added as a header.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
        Public FileByteStream As System.IO.Stream

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' The stream is stored as a reference and not read here, so its position at send time is
        ''' wherever the caller left it.
        ''' </summary>
        Public Sub New(ByVal FileName As String, ByVal IdentityUser As Integer, ByVal Length As Long, ByVal UserConected As String, ByVal FileByteStream As System.IO.Stream)
            MyBase.New
            Me.FileName = FileName
            Me.IdentityUser = IdentityUser
            Me.Length = Length
            Me.UserConected = UserConected
            Me.FileByteStream = FileByteStream
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class UploadFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Result
            Get
                ' This throws before the cast when the call failed or was cancelled, so callers
                ' should check Error or Cancelled first to avoid the exception.
                MyBase.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Result)
            End Get
        End Property
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class DownloadFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As RemoteFileInfo
            Get
                MyBase.RaiseExceptionIfNecessary
                ' results(0) must hold the returned RemoteFileInfo, and an empty array throws
                ' here.
                Return CType(Me.results(0),RemoteFileInfo)
            End Get
        End Property
    End Class
End Namespace
