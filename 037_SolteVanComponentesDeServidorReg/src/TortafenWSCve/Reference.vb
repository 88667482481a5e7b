' Wraps four SOAP operations of a remote web service in a client proxy built on
' SoapHttpClientProtocol, plus the event-argument types that carry asynchronous replies. Each
' operation has three calling styles: a blocking call through Invoke, a Begin/End pair through
' BeginInvoke and EndInvoke, and an event-based Async call whose completion passes through a
' private callback into a public Completed event. Every style packs the parameters into an object
' array in declaration order. The reply is an object array whose slot 0 is the return value and
' whose later slots are the ByRef parameters in order. A private flag lets default credentials,
' which are switched on only for a localhost endpoint, be dropped when the endpoint moves
' elsewhere, unless the caller chose them.
Option Strict Off
Option Explicit On


Namespace TortafenWSCve
    
    ''' <summary>
    ''' Holds the endpoint address and credential state shared by every call made through one
    ''' instance. Several Async calls can be pending at once, and each is told apart by its
    ''' userState.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="wsCVESoap", [Namespace]:="http://tempuri.org/WebTORTAFEN.WebServices/wsCVE")>  _
    Public Class wsCVE
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One completion delegate per operation. Each is created on the first Async call and then
        ''' reused, so later calls don't allocate a new delegate.
        ''' </summary>
        Private PublicacionEnumeradosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SetCVEOperationCompleted As System.Threading.SendOrPostCallback
        
        Private VerifyCVEOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RevocarCVEOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once UseDefaultCredentials counts as decided, either by the caller or by the
        ''' constructor for a non-local endpoint. While it is False, the Url setter may switch
        ''' default credentials back off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Sets the fixed endpoint and then settles credentials. For a host of localhost on port
        ''' 8080, IsLocalFileSystemWebService gives True, so default credentials turn on but stay
        ''' revocable. For any other endpoint, the base default is left as it is and marked as
        ''' decided.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Assigning through the shadowed Url runs its setter, which checks the credential rule
            ' against whatever address the base class held before.
            Me.Url = "http://cve-server.example:40004/wscve/wsCVE.asmx"
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Setting the shadowed property marks the flag True, so the next line must reset
                ' it to False. Swapping these two lines would make the credentials look
                ' caller-chosen, and the Url setter would never clear them.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Only one transition changes credentials: moving from a localhost address on port 1024 or
        ''' above to a non-local one while the flag is False. Example: the constructor turned
        ''' credentials on for localhost:8080, and the caller then assigns a remote host, so
        ''' UseDefaultCredentials becomes False before the new address is stored.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the explicit flag stays False.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment, even of the current value, marks credentials as caller-chosen. That
        ''' turns off the Url setter's automatic reset.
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
        ''' Raised from the private completion handlers once an Async call finishes. The subscriber
        ''' check happens at completion time, not when the call starts.
        ''' </summary>
        Public Event PublicacionEnumeradosCompleted As PublicacionEnumeradosCompletedEventHandler
        
        Public Event SetCVECompleted As SetCVECompletedEventHandler
        
        Public Event VerifyCVECompleted As VerifyCVECompletedEventHandler
        
        Public Event RevocarCVECompleted As RevocarCVECompletedEventHandler
        
        ''' <summary>
        ''' Blocking call with no reply values, so the array Invoke returns is discarded. A server
        ''' fault surfaces as an exception from Invoke.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/WebTORTAFEN.WebServices/wsCVE/PublicacionEnumerados", RequestNamespace:="http://tempuri.org/WebTORTAFEN.WebServices/wsCVE", ResponseNamespace:="http://tempuri.org/WebTORTAFEN.WebServices/wsCVE", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub PublicacionEnumerados(ByVal iTipoSerie As TiposCVESeries, ByVal iTipoMostrable As TiposCVEMostrable, ByVal iTipoCve As TiposCVE, ByVal iTipoIdioma As TiposIdiomas)
            Me.Invoke("PublicacionEnumerados", New Object() {iTipoSerie, iTipoMostrable, iTipoCve, iTipoIdioma})
        End Sub
        
        ''' <summary>
        ''' Starts the same request without blocking. The returned IAsyncResult must later go to
        ''' EndPublicacionEnumerados, which waits for the reply and rethrows any failure.
        ''' </summary>
        Public Function BeginPublicacionEnumerados(ByVal iTipoSerie As TiposCVESeries, ByVal iTipoMostrable As TiposCVEMostrable, ByVal iTipoCve As TiposCVE, ByVal iTipoIdioma As TiposIdiomas, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("PublicacionEnumerados", New Object() {iTipoSerie, iTipoMostrable, iTipoCve, iTipoIdioma}, callback, asyncState)
        End Function
        
        Public Sub EndPublicacionEnumerados(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub
        
        Public Overloads Sub PublicacionEnumeradosAsync(ByVal iTipoSerie As TiposCVESeries, ByVal iTipoMostrable As TiposCVEMostrable, ByVal iTipoCve As TiposCVE, ByVal iTipoIdioma As TiposIdiomas)
            Me.PublicacionEnumeradosAsync(iTipoSerie, iTipoMostrable, iTipoCve, iTipoIdioma, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState identifies this call for CancelAsync and comes back in the Completed event.
        ''' The shorter overload passes Nothing.
        ''' </summary>
        Public Overloads Sub PublicacionEnumeradosAsync(ByVal iTipoSerie As TiposCVESeries, ByVal iTipoMostrable As TiposCVEMostrable, ByVal iTipoCve As TiposCVE, ByVal iTipoIdioma As TiposIdiomas, ByVal userState As Object)
            If (Me.PublicacionEnumeradosOperationCompleted Is Nothing) Then
                Me.PublicacionEnumeradosOperationCompleted = AddressOf Me.OnPublicacionEnumeradosOperationCompleted
            End If
            Me.InvokeAsync("PublicacionEnumerados", New Object() {iTipoSerie, iTipoMostrable, iTipoCve, iTipoIdioma}, Me.PublicacionEnumeradosOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when InvokeAsync finishes, with arg being the InvokeCompletedEventArgs it built.
        ''' Because this operation returns nothing, only the error, cancellation and userState are
        ''' forwarded, in a plain AsyncCompletedEventArgs.
        ''' </summary>
        Private Sub OnPublicacionEnumeradosOperationCompleted(ByVal arg As Object)
            ' Reads the event's hidden backing field, which is Nothing when no handler is
            ' attached. This skips building arguments that nobody will read.
            If (Not (Me.PublicacionEnumeradosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent PublicacionEnumeradosCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' oBinario is ByRef and travels as base64 text. The service returns a byte array in slot 1
        ''' that replaces the caller's array, and the Boolean outcome in slot 0.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/WebTORTAFEN.WebServices/wsCVE/SetCVE", RequestNamespace:="http://tempuri.org/WebTORTAFEN.WebServices/wsCVE", ResponseNamespace:="http://tempuri.org/WebTORTAFEN.WebServices/wsCVE", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetCVE(ByVal sToken As String, ByVal iIdTipoSerie As Integer, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef oBinario() As Byte, ByVal sMotivo() As String, ByVal iMostrable As TiposCVEMostrable, ByVal iIdIdioma As Integer, ByVal sUsuario As String) As Boolean
            Dim results() As Object = Me.Invoke("SetCVE", New Object() {sToken, iIdTipoSerie, oBinario, sMotivo, iMostrable, iIdIdioma, sUsuario})
            ' The caller's variable is overwritten with the returned array. If slot 1 is Nothing,
            ' the variable becomes Nothing too.
            oBinario = CType(results(1),Byte())
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' oBinario is ByVal here because the updated bytes only exist once the reply arrives.
        ''' EndSetCVE hands them back through its ByRef parameter.
        ''' </summary>
        Public Function BeginSetCVE(ByVal sToken As String, ByVal iIdTipoSerie As Integer, ByVal oBinario() As Byte, ByVal sMotivo() As String, ByVal iMostrable As TiposCVEMostrable, ByVal iIdIdioma As Integer, ByVal sUsuario As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SetCVE", New Object() {sToken, iIdTipoSerie, oBinario, sMotivo, iMostrable, iIdIdioma, sUsuario}, callback, asyncState)
        End Function
        
        Public Function EndSetCVE(ByVal asyncResult As System.IAsyncResult, ByRef oBinario() As Byte) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            oBinario = CType(results(1),Byte())
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SetCVEAsync(ByVal sToken As String, ByVal iIdTipoSerie As Integer, ByVal oBinario() As Byte, ByVal sMotivo() As String, ByVal iMostrable As TiposCVEMostrable, ByVal iIdIdioma As Integer, ByVal sUsuario As String)
            Me.SetCVEAsync(sToken, iIdTipoSerie, oBinario, sMotivo, iMostrable, iIdIdioma, sUsuario, Nothing)
        End Sub
        
        ''' <summary>
        ''' The returned bytes come back through SetCVECompletedEventArgs.oBinario, not through the
        ''' array passed here.
        ''' </summary>
        Public Overloads Sub SetCVEAsync(ByVal sToken As String, ByVal iIdTipoSerie As Integer, ByVal oBinario() As Byte, ByVal sMotivo() As String, ByVal iMostrable As TiposCVEMostrable, ByVal iIdIdioma As Integer, ByVal sUsuario As String, ByVal userState As Object)
            If (Me.SetCVEOperationCompleted Is Nothing) Then
                Me.SetCVEOperationCompleted = AddressOf Me.OnSetCVEOperationCompleted
            End If
            Me.InvokeAsync("SetCVE", New Object() {sToken, iIdTipoSerie, oBinario, sMotivo, iMostrable, iIdIdioma, sUsuario}, Me.SetCVEOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetCVEOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetCVECompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Forwards the whole reply array, so the typed values are only unpacked when a
                ' handler reads them.
                RaiseEvent SetCVECompleted(Me, New SetCVECompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' oBinario and bBinarioCorrecto are sent in the request and also read back. Slot 0 holds
        ''' the String result, slot 1 the bytes and slot 2 the Boolean. sdtFecha is sent as plain
        ''' text, so its format is left to the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/WebTORTAFEN.WebServices/wsCVE/VerifyCVE", RequestNamespace:="http://tempuri.org/WebTORTAFEN.WebServices/wsCVE", ResponseNamespace:="http://tempuri.org/WebTORTAFEN.WebServices/wsCVE", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function VerifyCVE(ByVal sToken As String, ByVal sCVE As String, ByVal sdtFecha As String, ByVal bComprobarIntegridad As Boolean, ByVal bDevolverBytes As Boolean, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef oBinario() As Byte, ByRef bBinarioCorrecto As Boolean) As String
            Dim results() As Object = Me.Invoke("VerifyCVE", New Object() {sToken, sCVE, sdtFecha, bComprobarIntegridad, bDevolverBytes, oBinario, bBinarioCorrecto})
            oBinario = CType(results(1),Byte())
            bBinarioCorrecto = CType(results(2),Boolean)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' bBinarioCorrecto is only an input here. Its returned value comes from EndVerifyCVE.
        ''' </summary>
        Public Function BeginVerifyCVE(ByVal sToken As String, ByVal sCVE As String, ByVal sdtFecha As String, ByVal bComprobarIntegridad As Boolean, ByVal bDevolverBytes As Boolean, ByVal oBinario() As Byte, ByVal bBinarioCorrecto As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("VerifyCVE", New Object() {sToken, sCVE, sdtFecha, bComprobarIntegridad, bDevolverBytes, oBinario, bBinarioCorrecto}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Must receive the IAsyncResult from BeginVerifyCVE. It unpacks the same three slots as
        ''' the blocking call.
        ''' </summary>
        Public Function EndVerifyCVE(ByVal asyncResult As System.IAsyncResult, ByRef oBinario() As Byte, ByRef bBinarioCorrecto As Boolean) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            oBinario = CType(results(1),Byte())
            bBinarioCorrecto = CType(results(2),Boolean)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub VerifyCVEAsync(ByVal sToken As String, ByVal sCVE As String, ByVal sdtFecha As String, ByVal bComprobarIntegridad As Boolean, ByVal bDevolverBytes As Boolean, ByVal oBinario() As Byte, ByVal bBinarioCorrecto As Boolean)
            Me.VerifyCVEAsync(sToken, sCVE, sdtFecha, bComprobarIntegridad, bDevolverBytes, oBinario, bBinarioCorrecto, Nothing)
        End Sub
        
        Public Overloads Sub VerifyCVEAsync(ByVal sToken As String, ByVal sCVE As String, ByVal sdtFecha As String, ByVal bComprobarIntegridad As Boolean, ByVal bDevolverBytes As Boolean, ByVal oBinario() As Byte, ByVal bBinarioCorrecto As Boolean, ByVal userState As Object)
            If (Me.VerifyCVEOperationCompleted Is Nothing) Then
                Me.VerifyCVEOperationCompleted = AddressOf Me.OnVerifyCVEOperationCompleted
            End If
            Me.InvokeAsync("VerifyCVE", New Object() {sToken, sCVE, sdtFecha, bComprobarIntegridad, bDevolverBytes, oBinario, bBinarioCorrecto}, Me.VerifyCVEOperationCompleted, userState)
        End Sub
        
        Private Sub OnVerifyCVEOperationCompleted(ByVal arg As Object)
            If (Not (Me.VerifyCVECompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The three reply values are read later from VerifyCVECompletedEventArgs, each
                ' guarded by the error check.
                RaiseEvent VerifyCVECompleted(Me, New VerifyCVECompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Only a Boolean comes back, in slot 0. There are no ByRef parameters to copy back.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/WebTORTAFEN.WebServices/wsCVE/RevocarCVE", RequestNamespace:="http://tempuri.org/WebTORTAFEN.WebServices/wsCVE", ResponseNamespace:="http://tempuri.org/WebTORTAFEN.WebServices/wsCVE", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RevocarCVE(ByVal sToken As String, ByVal sCVE As String, ByVal sMotivo As String, ByVal sUsuario As String) As Boolean
            Dim results() As Object = Me.Invoke("RevocarCVE", New Object() {sToken, sCVE, sMotivo, sUsuario})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginRevocarCVE(ByVal sToken As String, ByVal sCVE As String, ByVal sMotivo As String, ByVal sUsuario As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("RevocarCVE", New Object() {sToken, sCVE, sMotivo, sUsuario}, callback, asyncState)
        End Function
        
        Public Function EndRevocarCVE(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub RevocarCVEAsync(ByVal sToken As String, ByVal sCVE As String, ByVal sMotivo As String, ByVal sUsuario As String)
            Me.RevocarCVEAsync(sToken, sCVE, sMotivo, sUsuario, Nothing)
        End Sub
        
        Public Overloads Sub RevocarCVEAsync(ByVal sToken As String, ByVal sCVE As String, ByVal sMotivo As String, ByVal sUsuario As String, ByVal userState As Object)
            If (Me.RevocarCVEOperationCompleted Is Nothing) Then
                Me.RevocarCVEOperationCompleted = AddressOf Me.OnRevocarCVEOperationCompleted
            End If
            Me.InvokeAsync("RevocarCVE", New Object() {sToken, sCVE, sMotivo, sUsuario}, Me.RevocarCVEOperationCompleted, userState)
        End Sub
        
        Private Sub OnRevocarCVEOperationCompleted(ByVal arg As Object)
            If (Not (Me.RevocarCVECompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RevocarCVECompleted(Me, New RevocarCVECompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending Async call that was started with the same userState.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Treats an address as local when its host is localhost in any letter case and its port is
        ''' 1024 or above. Nothing or an empty string gives False before any parsing. For example,
        ''' localhost on port 80 gives False because 80 is below 1024.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed address makes the Uri constructor throw UriFormatException,
            ' which reaches whoever assigned Url.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Carries the raw reply array from InvokeAsync. Each typed property calls
    ''' RaiseExceptionIfNecessary before indexing, so a failed or cancelled call throws instead of
    ''' returning reply slots.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SetCVECompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Slot 0 holds the Boolean outcome and slot 1 the returned bytes, matching the SetCVE
        ''' reply order.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws TargetInvocationException wrapping Error if the call failed, or
                ' InvalidOperationException if it was cancelled.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        Public ReadOnly Property oBinario() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),Byte())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class VerifyCVECompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Slot 0 holds the String result, slot 1 the bytes and slot 2 the Boolean, matching the
        ''' order VerifyCVE unpacks.
        ''' </summary>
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
        
        Public ReadOnly Property oBinario() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),Byte())
            End Get
        End Property
        
        Public ReadOnly Property bBinarioCorrecto() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(2),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Exposes only the Boolean in slot 0. Reading it after a failed or cancelled call throws
    ''' instead of returning a value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RevocarCVECompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
End Namespace
