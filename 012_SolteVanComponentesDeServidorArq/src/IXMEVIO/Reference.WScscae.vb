' Wraps three remote SOAP operations that each send one string, sNif, and get back a Boolean, a
' String or a DataSet, and offers each as a blocking call, a Begin/End pair and an event-based
' Async call. Every form hands the operation name and a one-element argument array to the base
' Invoke, BeginInvoke/EndInvoke or InvokeAsync. Event-based calls reuse one cached callback per
' operation. That callback rewraps the base InvokeCompletedEventArgs into an operation-specific
' args class whose Result throws if the call failed or was cancelled. The Url and
' UseDefaultCredentials properties share a private flag: credentials switched on automatically for
' a local endpoint are switched off again when the URL moves elsewhere, unless the caller set
' them.
Option Strict Off
Option Explicit On


Namespace IXMEVIO
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WScscaeSoap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WScscae
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback for event-based EsArquitectoHabilitado calls, and likewise the two
        ''' fields below for their operations; each stays Nothing until the first Async call builds
        ''' it and is then reused by every later call on this instance.
        ''' </summary>
        Private EsArquitectoHabilitadoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DameFechaDeActualizacionRegistroDeArquitectoHabilitadoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DameDatosDeRegistroDeArquitectoHabilitadoOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while UseDefaultCredentials holds the value the constructor chose for a local
        ''' endpoint; once True, through the public setter or a non-local constructor URL, the Url
        ''' setter leaves credentials alone.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = "http://servidor.example/wscscae/wscscae.asmx"
            ' The URL just assigned decides the branch. A local endpoint gets default credentials
            ' with the flag left False, so a later switch to a remote URL can revoke them. Any
            ' other endpoint marks credentials as caller-controlled.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that changing endpoint can also revoke credentials that were
        ''' enabled only because the previous endpoint was local.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three must hold: old URL local, credentials not set by the caller, new URL
                ' not local. Example: built for localhost on port 8080 and then pointed at another
                ' host on port 80, credentials become False; moving to localhost on port 9000
                ' instead leaves them True.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the flag stays False; assigning
                    ' Me.UseDefaultCredentials would mark the choice as the caller's.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment, even of the current value, counts as the caller's choice and stops the
        ''' Url setter from changing credentials from then on.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised by the cached completion callback, which InvokeAsync posts through the
        ''' synchronization context current when the Async method was called, so in a UI application
        ''' handlers run on the thread that started the call.
        ''' </summary>
        Public Event EsArquitectoHabilitadoCompleted As EsArquitectoHabilitadoCompletedEventHandler
        
        Public Event DameFechaDeActualizacionRegistroDeArquitectoHabilitadoCompleted As DameFechaDeActualizacionRegistroDeArquitectoHabilitadoCompletedEventHandler
        
        Public Event DameDatosDeRegistroDeArquitectoHabilitadoCompleted As DameDatosDeRegistroDeArquitectoHabilitadoCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal, wrapped: the request body is one element named after the operation
        ''' with a child element sNif, and the reply's single value comes back as results(0). SOAP
        ''' faults and HTTP failures surface as exceptions from Invoke.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EsArquitectoHabilitado", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EsArquitectoHabilitado(ByVal sNif As String) As Boolean
            Dim results() As Object = Me.Invoke("EsArquitectoHabilitado", New Object() {sNif})
            ' With Option Strict Off, CType converts the boxed reply value; a Nothing element
            ' converts to False rather than throwing.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Starts the same request without blocking; the returned IAsyncResult goes to
        ''' EndEsArquitectoHabilitado, which waits for the reply and rethrows any failure.
        ''' </summary>
        Public Function BeginEsArquitectoHabilitado(ByVal sNif As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("EsArquitectoHabilitado", New Object() {sNif}, callback, asyncState)
        End Function
        
        Public Function EndEsArquitectoHabilitado(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub EsArquitectoHabilitadoAsync(ByVal sNif As String)
            Me.EsArquitectoHabilitadoAsync(sNif, Nothing)
        End Sub
        
        Public Overloads Sub EsArquitectoHabilitadoAsync(ByVal sNif As String, ByVal userState As Object)
            ' The callback is built once per instance; InvokeAsync invokes it when the request
            ' finishes, whether it succeeded, failed or was cancelled.
            If (Me.EsArquitectoHabilitadoOperationCompleted Is Nothing) Then
                Me.EsArquitectoHabilitadoOperationCompleted = AddressOf Me.OnEsArquitectoHabilitadoOperationCompleted
            End If
            ' userState travels with the request and comes back in the event args; it is also the
            ' key CancelAsync uses to find this call.
            Me.InvokeAsync("EsArquitectoHabilitado", New Object() {sNif}, Me.EsArquitectoHabilitadoOperationCompleted, userState)
        End Sub
        
        Private Sub OnEsArquitectoHabilitadoOperationCompleted(ByVal arg As Object)
            ' Tests the event's implicit backing field: with no subscribers the reply is dropped
            ' and no args object is built.
            If (Not (Me.EsArquitectoHabilitadoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error, Cancelled and UserState pass straight through; Results may be unusable
                ' when Error is set, which is why the args' Result getter checks first.
                RaiseEvent EsArquitectoHabilitadoCompleted(Me, New EsArquitectoHabilitadoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same wrapped literal form; the reply is returned as text exactly as deserialized, and
        ''' nothing here parses it.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DameFechaDeActualizacionRegistroDeArquitectoHabilitado", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DameFechaDeActualizacionRegistroDeArquitectoHabilitado(ByVal sNif As String) As String
            Dim results() As Object = Me.Invoke("DameFechaDeActualizacionRegistroDeArquitectoHabilitado", New Object() {sNif})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginDameFechaDeActualizacionRegistroDeArquitectoHabilitado(ByVal sNif As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DameFechaDeActualizacionRegistroDeArquitectoHabilitado", New Object() {sNif}, callback, asyncState)
        End Function
        
        Public Function EndDameFechaDeActualizacionRegistroDeArquitectoHabilitado(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub DameFechaDeActualizacionRegistroDeArquitectoHabilitadoAsync(ByVal sNif As String)
            Me.DameFechaDeActualizacionRegistroDeArquitectoHabilitadoAsync(sNif, Nothing)
        End Sub
        
        Public Overloads Sub DameFechaDeActualizacionRegistroDeArquitectoHabilitadoAsync(ByVal sNif As String, ByVal userState As Object)
            If (Me.DameFechaDeActualizacionRegistroDeArquitectoHabilitadoOperationCompleted Is Nothing) Then
                Me.DameFechaDeActualizacionRegistroDeArquitectoHabilitadoOperationCompleted = AddressOf Me.OnDameFechaDeActualizacionRegistroDeArquitectoHabilitadoOperationCompleted
            End If
            Me.InvokeAsync("DameFechaDeActualizacionRegistroDeArquitectoHabilitado", New Object() {sNif}, Me.DameFechaDeActualizacionRegistroDeArquitectoHabilitadoOperationCompleted, userState)
        End Sub
        
        Private Sub OnDameFechaDeActualizacionRegistroDeArquitectoHabilitadoOperationCompleted(ByVal arg As Object)
            If (Not (Me.DameFechaDeActualizacionRegistroDeArquitectoHabilitadoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DameFechaDeActualizacionRegistroDeArquitectoHabilitadoCompleted(Me, New DameFechaDeActualizacionRegistroDeArquitectoHabilitadoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The DataSet is rebuilt from the reply's XML by the SOAP deserializer, so its tables and
        ''' columns are whatever the service sends.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DameDatosDeRegistroDeArquitectoHabilitado", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DameDatosDeRegistroDeArquitectoHabilitado(ByVal sNif As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("DameDatosDeRegistroDeArquitectoHabilitado", New Object() {sNif})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginDameDatosDeRegistroDeArquitectoHabilitado(ByVal sNif As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DameDatosDeRegistroDeArquitectoHabilitado", New Object() {sNif}, callback, asyncState)
        End Function
        
        Public Function EndDameDatosDeRegistroDeArquitectoHabilitado(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub DameDatosDeRegistroDeArquitectoHabilitadoAsync(ByVal sNif As String)
            Me.DameDatosDeRegistroDeArquitectoHabilitadoAsync(sNif, Nothing)
        End Sub
        
        Public Overloads Sub DameDatosDeRegistroDeArquitectoHabilitadoAsync(ByVal sNif As String, ByVal userState As Object)
            If (Me.DameDatosDeRegistroDeArquitectoHabilitadoOperationCompleted Is Nothing) Then
                Me.DameDatosDeRegistroDeArquitectoHabilitadoOperationCompleted = AddressOf Me.OnDameDatosDeRegistroDeArquitectoHabilitadoOperationCompleted
            End If
            Me.InvokeAsync("DameDatosDeRegistroDeArquitectoHabilitado", New Object() {sNif}, Me.DameDatosDeRegistroDeArquitectoHabilitadoOperationCompleted, userState)
        End Sub
        
        Private Sub OnDameDatosDeRegistroDeArquitectoHabilitadoOperationCompleted(ByVal arg As Object)
            If (Not (Me.DameDatosDeRegistroDeArquitectoHabilitadoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DameDatosDeRegistroDeArquitectoHabilitadoCompleted(Me, New DameDatosDeRegistroDeArquitectoHabilitadoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Public Shadows exposes the base class's protected CancelAsync. The pending call started
        ''' with a matching userState is cancelled; its completion event reports Cancelled = True
        ''' and its Result getter throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Local means host localhost, compared without regard to case, and port 1024 or higher.
        ''' Example: localhost on port 8080 gives True; localhost on port 80 gives False, as does
        ''' any other host name, including a numeric loopback address.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing or String.Empty returns False before parsing, since System.Uri would reject
            ' either.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL makes the Uri constructor throw, and the exception
            ' reaches whoever called the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class EsArquitectoHabilitadoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw reply array from the base protocol; index 0 holds the operation's return value.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                ' RaiseExceptionIfNecessary throws when the call failed or was cancelled, so check
                ' e.Error and e.Cancelled before reading Result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class DameFechaDeActualizacionRegistroDeArquitectoHabilitadoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class DameDatosDeRegistroDeArquitectoHabilitadoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                ' After the guard, returns the same DataSet instance the reply carried, so changes
                ' a handler makes to it are visible to any other reader of Result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
End Namespace
