' Defines the SOAP message contracts and a client proxy for a file upload and download service.
' Result carries one string in its message body. DownloadRequest sends the user id and
' connected-user name as message headers and the file name as the body. ServiceClient inherits
' ClientBase and forwards each blocking, Begin and End call to the base Channel. The event-style
' Async methods go through InvokeAsync, using delegates that each instance creates on first use
' and then reuses: the request is packed into an object array, unpacked for Begin, the End result
' is wrapped back into an array, and a Completed event is raised.
Imports System.ServiceModel

Namespace MtomServiceTortafen
    
    ''' <summary>
    ''' Because IsWrapped is true, the body member sits inside a wrapper element named Result, not
    ''' directly in the SOAP body.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="Result", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class Result
        
        ''' <summary>
        ''' Order 0 makes this the first and only element inside the Result wrapper.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
        Public sResult As String
        
        ''' <summary>
        ''' Leaves sResult as Nothing; the second constructor fills it in one step.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal sResult As String)
            MyBase.New
            Me.sResult = sResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Only FileName goes in the wrapped body; the two other fields travel as SOAP headers in the
    ''' same namespace.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="DownloadRequest", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class DownloadRequest
        
        ''' <summary>
        ''' When the parameterless constructor is used, this header is sent as 0 unless it is set
        ''' explicitly.
        ''' </summary>
        <System.ServiceModel.MessageHeaderAttribute(Namespace:="http://tempuri.org/")>  _
        Public IdentityUser As Integer
        
        <System.ServiceModel.MessageHeaderAttribute(Namespace:="http://tempuri.org/")>  _
        Public UserConected As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
        Public FileName As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies each argument into the field of the same name; Me. is needed because the
        ''' parameters hide the fields.
        ''' </summary>
        Public Sub New(ByVal IdentityUser As Integer, ByVal UserConected As String, ByVal FileName As String)
            MyBase.New
            Me.IdentityUser = IdentityUser
            Me.UserConected = UserConected
            Me.FileName = FileName
        End Sub
    End Class
    
    ''' <summary>
    ''' Each IService member here only forwards to the base Channel, so all endpoint, binding and
    ''' error behaviour comes from ClientBase and its configuration.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class ServiceClient
        Inherits System.ServiceModel.ClientBase(Of SolteVan.TorneRa.MtomServiceTortafen.IService)
        Implements SolteVan.TorneRa.MtomServiceTortafen.IService
        
        ''' <summary>
        ''' These six delegate fields stay Nothing until the matching Async method first runs, then
        ''' hold for the life of the client.
        ''' </summary>
        Private onBeginUploadFileDelegate As BeginOperationDelegate
        
        Private onEndUploadFileDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' InvokeAsync posts this callback through the synchronization context captured when the
        ''' call began, so the Completed event is raised on that context, such as a UI thread.
        ''' </summary>
        Private onUploadFileCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginDownloadFileDelegate As BeginOperationDelegate
        
        Private onEndDownloadFileDelegate As EndOperationDelegate
        
        Private onDownloadFileCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The constructors only pick how ClientBase finds its endpoint: from the default
        ''' configuration, a named endpoint, an address override, or an explicit binding.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        Public Event UploadFileCompleted As EventHandler(Of UploadFileCompletedEventArgs)
        
        Public Event DownloadFileCompleted As EventHandler(Of DownloadFileCompletedEventArgs)
        
        ''' <summary>
        ''' Blocks until the reply arrives; faults and communication errors surface here as
        ''' exceptions.
        ''' </summary>
        Public Function UploadFile(ByVal request As RemoteFileInfo) As Result Implements IService.UploadFile
            Return MyBase.Channel.UploadFile(request)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginUploadFile(ByVal request As RemoteFileInfo, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements IService.BeginUploadFile
            Return MyBase.Channel.BeginUploadFile(request, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndUploadFile(ByVal result As System.IAsyncResult) As Result Implements IService.EndUploadFile
            Return MyBase.Channel.EndUploadFile(result)
        End Function
        
        ''' <summary>
        ''' inValues is the array built in UploadFileAsync, so index 0 always holds the request.
        ''' </summary>
        Private Function OnBeginUploadFile(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim request As RemoteFileInfo = CType(inValues(0),RemoteFileInfo)
            Return Me.BeginUploadFile(request, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Wraps the single return value so InvokeAsync hands it on as Results(0).
        ''' </summary>
        Private Function OnEndUploadFile(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Result = Me.EndUploadFile(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnUploadFileCompleted(ByVal state As Object)
            ' UploadFileCompletedEvent is the backing field VB creates for the event; it is
            ' Nothing when no handler is attached, and then the outcome, including any error, is
            ' dropped.
            If (Not (Me.UploadFileCompletedEvent) Is Nothing) Then
                Dim e As InvokeAsyncCompletedEventArgs = CType(state,InvokeAsyncCompletedEventArgs)
                ' Error, Cancelled and UserState are copied from the base arguments, and the
                ' Result is passed on inside Results.
                RaiseEvent UploadFileCompleted(Me, New UploadFileCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub UploadFileAsync(ByVal request As RemoteFileInfo)
            Me.UploadFileAsync(request, Nothing)
        End Sub
        
        ''' <summary>
        ''' The delegates are created lazily on the first call; InvokeAsync then runs Begin and End
        ''' off the calling thread and posts completion through the Completed delegate.
        ''' </summary>
        Public Sub UploadFileAsync(ByVal request As RemoteFileInfo, ByVal userState As Object)
            If (Me.onBeginUploadFileDelegate Is Nothing) Then
                Me.onBeginUploadFileDelegate = AddressOf Me.OnBeginUploadFile
            End If
            If (Me.onEndUploadFileDelegate Is Nothing) Then
                Me.onEndUploadFileDelegate = AddressOf Me.OnEndUploadFile
            End If
            If (Me.onUploadFileCompletedDelegate Is Nothing) Then
                Me.onUploadFileCompletedDelegate = AddressOf Me.OnUploadFileCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginUploadFileDelegate, New Object() {request}, Me.onEndUploadFileDelegate, Me.onUploadFileCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Returns the file description sent back by the service for the named file.
        ''' </summary>
        Public Function DownloadFile(ByVal request As DownloadRequest) As RemoteFileInfo Implements IService.DownloadFile
            Return MyBase.Channel.DownloadFile(request)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BeginDownloadFile(ByVal request As DownloadRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements IService.BeginDownloadFile
            Return MyBase.Channel.BeginDownloadFile(request, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EndDownloadFile(ByVal result As System.IAsyncResult) As RemoteFileInfo Implements IService.EndDownloadFile
            Return MyBase.Channel.EndDownloadFile(result)
        End Function
        
        ''' <summary>
        ''' Index 0 holds the DownloadRequest packed by DownloadFileAsync.
        ''' </summary>
        Private Function OnBeginDownloadFile(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim request As DownloadRequest = CType(inValues(0),DownloadRequest)
            Return Me.BeginDownloadFile(request, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The single RemoteFileInfo becomes Results(0) in the completion arguments.
        ''' </summary>
        Private Function OnEndDownloadFile(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As RemoteFileInfo = Me.EndDownloadFile(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnDownloadFileCompleted(ByVal state As Object)
            ' With no handler attached to DownloadFileCompleted, the downloaded result and any
            ' error are discarded.
            If (Not (Me.DownloadFileCompletedEvent) Is Nothing) Then
                Dim e As InvokeAsyncCompletedEventArgs = CType(state,InvokeAsyncCompletedEventArgs)
                RaiseEvent DownloadFileCompleted(Me, New DownloadFileCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Sub DownloadFileAsync(ByVal request As DownloadRequest)
            Me.DownloadFileAsync(request, Nothing)
        End Sub
        
        ''' <summary>
        ''' Mirrors UploadFileAsync; userState comes back unchanged in the event arguments so a
        ''' caller can match overlapping downloads.
        ''' </summary>
        Public Sub DownloadFileAsync(ByVal request As DownloadRequest, ByVal userState As Object)
            If (Me.onBeginDownloadFileDelegate Is Nothing) Then
                Me.onBeginDownloadFileDelegate = AddressOf Me.OnBeginDownloadFile
            End If
            If (Me.onEndDownloadFileDelegate Is Nothing) Then
                Me.onEndDownloadFileDelegate = AddressOf Me.OnEndDownloadFile
            End If
            If (Me.onDownloadFileCompletedDelegate Is Nothing) Then
                Me.onDownloadFileCompletedDelegate = AddressOf Me.OnDownloadFileCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginDownloadFileDelegate, New Object() {request}, Me.onEndDownloadFileDelegate, Me.onDownloadFileCompletedDelegate, userState)
        End Sub
    End Class
End Namespace
